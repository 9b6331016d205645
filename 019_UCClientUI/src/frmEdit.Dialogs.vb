' The partial form is reused as several modal editors. Each Show... function translates the form,
' reveals one panel, sizes the window, shows it through ShowDialogRtl, and then copies control
' values back into a dbPacket that it returns. In the dialing rules editor, txtTest_TextChanged
' matches a test number against each grid rule and encodes the outcome in btnDial.Tag, which
' btnDial_Click decodes into a message. The availability handlers open a second frmEdit to edit
' one action and write a summary into the grid row, keeping a clone of the packet in the row's
' Tag. Every routine passes runtime errors to Common.DealError and resumes at the next statement.
Imports System.Text.RegularExpressions
Imports UCClient

Partial Public Class frmEdit
    Inherits System.Windows.Forms.Form

    '   BEGIN PRESENCE VIEW PAGE
    Public Function ShowPVPageDialog( _
    ByVal xConfig As dbPacket) As dbPacket

        ' Because the handler ends in Resume Next, a failing step is reported and the following
        ' statement still runs, so the dialog still opens even if one field cannot be filled.
        On Error GoTo ErrorHandler
        Translate(Me)
        Text = QT("Edit page")
        HelpId = frmHelp.HelpPage.OperatorPresence

        ' A Nothing argument means a new page: a fresh packet gets a translated placeholder label,
        ' and that same packet is filled and returned on OK.
        If xConfig Is Nothing Then
            xConfig = New dbPacket
            xConfig.Value("Label") = QT("(New page)")
        End If
        txtTitle.Text = xConfig.Value("Label")
        ' The title can be edited only when IsFalse accepts the packet's "All" value.
        txtTitle.Enabled = IsFalse(xConfig.Value("All"))
        txtDDI.Text = xConfig.Value("DDI")
        txtColSize.Text = xConfig.Value("Columns")
        ' A zero or non-numeric column count is shown as an empty box; for example, "abc" gives
        ' Val 0 and is displayed as "".
        If Val(txtColSize.Text) = 0 Then txtColSize.Text = ""
        pnlPVPage.Visible = True

        ShowDialogRtl()
        ' Writes to the packet happen only after this check, so on Cancel the caller's packet
        ' keeps its values and the caller receives Nothing.
        If DialogResult = Windows.Forms.DialogResult.Cancel Then Return Nothing

        xConfig.Value("Label") = txtTitle.Text
        xConfig.Value("DDI") = txtDDI.Text
        ' Columns is stored as Val's number, so "3 cols" is saved as 3 and an empty box as 0.
        xConfig.Value("Columns") = Val(txtColSize.Text)

        Return xConfig
ErrorHandler:
        Common.DealError(Err.Description & " @ frmEdit.ShowPVPageDialog")
        Resume Next

    End Function
    '   END PRESENCE VIEW PAGE

    '   BEGIN RSS PAGE
    Public Function ShowRssPageDialog( _
    ByVal xConfig As dbPacket) As dbPacket

        On Error GoTo ErrorHandler
        Translate(Me)
        Text = QT("Edit page")

        If xConfig Is Nothing Then
            xConfig = New dbPacket
            xConfig.Value("Label") = QT("(New page)")
        End If
        txtRssTitle.Text = xConfig.Value("Label")
        txtRssUrl.Text = xConfig.Value("URL")
        pnlRssPage.Visible = True
        ' The window height follows the panel height plus a fixed margin of 75.
        Me.Height = pnlRssPage.Height + 75
        ShowDialogRtl()
        If DialogResult = Windows.Forms.DialogResult.Cancel Then Return Nothing

        xConfig.Value("Label") = txtRssTitle.Text
        xConfig.Value("URL") = txtRssUrl.Text

        Return xConfig
ErrorHandler:
        Common.DealError(Err.Description & " @ frmEdit.ShowRssPageDialog")
        Resume Next
    End Function
    '   END RSS PAGE

    '   BEGIN DIALING RULES
    Public Function ShowDialingRules( _
    ByVal xConfig As dbPacket) As dbPacket
        Dim i As dbPacket
        Dim p As Integer
        Dim lRuleNum As Integer

        On Error GoTo ErrorHandler
        Translate(Me)
        HelpId = frmHelp.HelpPage.PcSettingsDialing
        Text = QT("Advanced Dialing Rules")

        ' Nothing is replaced by an empty "Rules" packet, so both the loading loop and the non-OK
        ' return have a packet to use.
        If xConfig Is Nothing Then xConfig = New dbPacket("Rules")
        pnlDialingRule.Visible = True
        Me.Height = pnlDialingRule.Height + 90
        Column1.HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter

        ' A sub-packet becomes a grid row only when HasSubPacket("") is true; the Exclude column
        ' shows "1" or "0" according to IsTrue.
        For Each i In xConfig.SubPackets
            If i.HasSubPacket("") Then
                p = grdDialing.Rows.Add(i.Value("Name"), i.Value("Expression"), IIf(IsTrue(i.Value("Exclude")), "1", "0"))
            End If
        Next
        chkManual.Checked = IsTrue(xConfig.Value("Manual"))

        ShowDialogRtl()
        ' Unlike the page dialogs, any result other than OK returns the packet as it was loaded
        ' rather than Nothing.
        If DialogResult <> Windows.Forms.DialogResult.OK Then Return xConfig

        ' On OK the rules are rebuilt from scratch, so deleted rows disappear and the remaining
        ' rows are renumbered in grid order. A row whose trimmed name or expression is blank is
        ' skipped without using a number; for example, rows A, (blank), C are saved as Rule1 and
        ' Rule2.
        xConfig = New dbPacket("Rules")
        lRuleNum = 1
        For p = 0 To grdDialing.Rows.Count - 1
            If Len(Trim(grdDialing.Rows(p).Cells(0).Value)) <> 0 AndAlso _
            Len(Trim(grdDialing.Rows(p).Cells(1).Value)) <> 0 Then
                i = New dbPacket("Rule" & lRuleNum)
                i.Value("Name") = Trim(grdDialing.Rows(p).Cells(0).Value)
                i.Value("Expression") = Trim(grdDialing.Rows(p).Cells(1).Value)
                i.Value("Exclude") = grdDialing.Rows(p).Cells(2).Value
                xConfig.Append(i)
                lRuleNum += 1
            End If
        Next
        ' Manual is saved as "1" when checked and as an empty string otherwise.
        xConfig.Value("Manual") = IIf(chkManual.Checked, "1", "")

        Return xConfig
ErrorHandler:
        Common.DealError(Err.Description & " @ frmEdit.ShowDialingRules")
        Resume Next
    End Function

    Private Sub btnDial_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDial.Click
        On Error GoTo ErrorHandler
        Dim s As String = QT("(None)")

        ' Tag codes set by txtTest_TextChanged: 999 means automatic recognition, 0 means no match,
        ' n means that rule n allows dialing, and -n means that rule n excludes the number. A rule
        ' number n refers to grid row n-1, so Tag "-3" shows the name in row index 2 with the "not
        ' possible" text.
        If Val(btnDial.Tag) = 999 Then
            s = QT("(Automatic)")
        ElseIf Val(btnDial.Tag) <> 0 Then
            s = grdDialing.Rows(Math.Abs(Val(btnDial.Tag)) - 1).Cells(0).Value
        End If
        ' If the matched row has no name, its rule number is shown instead; for example, Tag "2"
        ' with an empty name shows "2".
        If Len(s) = 0 Then s = Math.Abs(Val(btnDial.Tag))

        ' 999 is positive, so automatic recognition is reported as dialing possible.
        If Val(btnDial.Tag) > 0 Then
            MsgBox(QT("Dialing would be possible for this number.") & vbNewLine & vbNewLine & _
                QT("Matched rule:") & " " & s, _
                MsgBoxStyle.Information, gAppDisplayName)
        Else
            MsgBox(QT("Dialing would not be possible for this number.") & vbNewLine & vbNewLine & _
                QT("Matched rule:") & " " & s, _
                MsgBoxStyle.Information, gAppDisplayName)
        End If
        Return
ErrorHandler:
        Common.DealError(Err.Description & " @ frmEdit.btnDial_Click")
        Resume Next
    End Sub

    Private Sub grdDialing_CellEndEdit( _
    ByVal sender As Object, _
    ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdDialing.CellEndEdit
        Dim s As String = ""

        On Error GoTo ErrorHandler
        ' An empty name gets the error text "Error". For the expression column, the pattern is
        ' compiled by matching it against an empty string.
        If e.ColumnIndex = 0 Then
            If Len(grdDialing.Rows(e.RowIndex).Cells(e.ColumnIndex).Value & "") = 0 Then
                s = QT("Error")
            End If
        ElseIf e.ColumnIndex = 1 Then
            ' An invalid pattern makes Regex throw; CheckErrorHandler copies the exception text
            ' into s, which becomes the cell's error text.
            On Error GoTo CheckErrorHandler
            Regex.IsMatch("", grdDialing.Rows(e.RowIndex).Cells(e.ColumnIndex).Value & "")
            ' The normal handler is restored so that later failures are reported to DealError
            ' instead of appearing as cell errors.
            On Error GoTo ErrorHandler
        End If
        ' Assigning an empty s clears an error left by an earlier edit once the value is
        ' corrected.
        grdDialing.Rows(e.RowIndex).Cells(e.ColumnIndex).ErrorText = s
        ' The test number is matched again so that the dial button reflects the edited rule.
        txtTest_TextChanged(Nothing, Nothing)
        Exit Sub

ErrorHandler:
        Common.DealError(Err.Description & " @ frmEdit.grdDialing_CellEndEdit")
        Resume Next

' Resume Next returns to the statement after the failing IsMatch, which reinstates the normal
' handler.
CheckErrorHandler:
        s = Err.Description
        Resume Next
    End Sub

    Private Sub txtTest_TextChanged( _
    ByVal sender As Object, _
    ByVal e As System.EventArgs) Handles txtTest.TextChanged
        Dim b As Boolean
        Dim lFlags As Integer = 0

        On Error GoTo ErrorHandler

        gLastFocusWindow = txtTest.Handle

        ' With automatic detection checked, a number that TestTelephoneNumbers recognises starts
        ' at 999; any later grid match overwrites it.
        If chkAuto.Checked Then
            If TestTelephoneNumbers(txtTest.Text) IsNot Nothing Then
                lFlags = 999
            End If
        End If

        btnDial.Enabled = Len(txtTest.Text) > 0

        ' Rules are checked in grid order. Each allowing match overwrites lFlags, so the last one
        ' wins, while the first excluding match stops the loop. For example, if rows 1 and 3
        ' allow, the result is 3; if row 2 is an excluding match, the loop stops at -2.
        For y As Integer = 0 To grdDialing.Rows.Count - 1
            If Len(Trim(grdDialing.Rows(y).Cells(1).Value)) <> 0 Then
                b = False
                ' An invalid pattern raises inside Regex.Match; Resume Next leaves b False, so a
                ' broken rule counts as no match on each keystroke.
                On Error Resume Next
                b = Regex.Match(txtTest.Text, grdDialing.Rows(y).Cells(1).Value).Success
                On Error GoTo ErrorHandler
                If b Then
                    If grdDialing.Rows(y).Cells(2).Value = "1" Then
                        lFlags = -(y + 1)
                        Exit For
                    End If
                    lFlags = y + 1
                End If
            End If
        Next
        ' The dial image appears only for positive codes, including 999; zero and negative codes
        ' get the other image.
        btnDial.Image = IIf(lFlags > 0, My.Resources.Dial16, My.Resources.Hide16)
        btnDial.Tag = lFlags & ""
        Return
ErrorHandler:
        Common.DealError(Err.Description & " @ frmEdit.txtTest_TextChanged")
        Resume Next
    End Sub

    Private Sub frmEdit_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error GoTo ErrorHandler
        ShowHelp(Me, 0)
        Return
ErrorHandler:
        Common.DealError(Err.Description & "  @  frmEdit.Load")
        Resume Next
    End Sub

    Private Sub btn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
        btnAvailAdd.Click, _
        btnAvailRemove.Click, _
        btnAvailEdit.Click, _
        btnAvailUp.Click, _
        btnAvailDown.Click
        Dim i As Integer = -1
        Dim xRule As dbPacket = Nothing

        On Error GoTo ErrorHandler

        If sender IsNot Nothing Then
            ' The button is chosen by its upper-cased control name. Up, Down and any other name
            ' exit without changing the grid.
            Select Case UCase(sender.name)
                Case "BTNAVAILADD"
                    Dim f As New frmEdit()
                    ' A cancelled editor result of Nothing leaves the grid untouched; otherwise a
                    ' blank row is appended and its index is kept for filling.
                    xRule = f.ShowAvailabilityAction(Nothing)
                    If xRule Is Nothing Then Exit Sub
                    i = grdAvailability.Rows.Add()

                Case "BTNAVAILEDIT"
                    If grdAvailability.SelectedRows.Count < 1 Then Exit Sub
                    Dim f As New frmEdit()
                    Dim xConfig As dbPacket = DirectCast(grdAvailability.SelectedRows(0).Tag, dbPacket)
                    ' If the editor returns Nothing, the row's existing packet is used later, so
                    ' the row is simply redrawn.
                    xRule = f.ShowAvailabilityAction(DirectCast(grdAvailability.SelectedRows(0).Tag, dbPacket))

                Case "BTNAVAILREMOVE"
                    If grdAvailability.SelectedRows.Count < 1 Then Exit Sub
                    grdAvailability.Rows.Remove(grdAvailability.SelectedRows(0))
                    Exit Sub

                Case "BTNAVAILUP"
                    Exit Sub

                Case "BTNAVAILDOWN"
                    Exit Sub

                Case Else
                    Exit Sub

            End Select
        End If

        ' i is still -1 only on the Edit path, which then works on the first selected row.
        If i = -1 Then i = grdAvailability.SelectedRows(0).Index
        If xRule Is Nothing Then xRule = grdAvailability.Rows(i).Tag
        ' The row keeps its own clone, taken before Action is blanked below, so the stored packet
        ' still contains Action.
        grdAvailability.Rows(i).Tag = xRule.Clone
        grdAvailability.Rows(i).Cells(0).Value = My.Resources.Availability16
        grdAvailability.Rows(i).Cells(1).Value = QT(Proper(xRule.Value("Action")))
        ' Action is removed from the working packet because column 1 already shows it, which keeps
        ' it out of the detail text.
        xRule.Value("Action") = ""
        Dim xClone As dbPacket = xRule.Clone
        ' The device is translated only in a second clone, so xRule keeps its raw Device value
        ' while the detail column shows the translated one.
        xClone.Value("Device") = QT(Proper(xRule.Value("Device")))
        grdAvailability.Rows(i).Cells(2).Value = xClone.TranslatedDebugOutput(gTranslate)

        Return
ErrorHandler:
        Common.DealError(Err.Description & "  @  frmEdit.btn_Click")
        Resume Next
    End Sub

    Private Sub cmbAvailAction_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbAvailAction.SelectedIndexChanged
        Dim xBrand As dbPacket

        On Error GoTo ErrorHandler
        If cmbAvailAction.SelectedItem Is Nothing Then Exit Sub

        ' The Tags are cleared first. Each Case sets the Tag of the controls it uses to the
        ' m_Config key they edit, and the closing lines show only controls with a non-empty Tag.
        ' PREFERRED sets no Tag, so its value controls all stay hidden.
        AATextbox.Tag = ""
        AACombo.Tag = ""
        AATextbox2.Tag = ""
        AATextbox.Width = cmbAvailAction.Width
        AACombo.Width = cmbAvailAction.Width

        AALabel.Text = QT("&Device:", True)
        AALabel2.Text = ""
        ' Positions are reset on every change because ABSENCE and MESSAGE move the text boxes up
        ' to the device row.
        AATextbox2.Top = AALabel2.Top - 3
        AATextbox.Top = AATextbox2.Top
        AACombo.Items.Clear()
        ' The device selector and its label appear only when more than one device is listed.
        cmbDevice.Visible = cmbDevice.Items.Count > 1
        AALabel.Visible = cmbDevice.Items.Count > 1

        ' Starting values come from m_Config, with "OFF" as the default State and "100" as the
        ' default Volume.
        Select Case cmbAvailAction.SelectedItem.Id
            Case "FORWARD", "DELAYED"

                AALabel2.Text = QT("Des&tination:", True)
                AATextbox.Tag = "Destination"
                AATextbox.Text = m_Config.Value("Destination")
                AAExplain.Text = QT("Enter the destination to forward to or leave blank to cancel")

            Case "DND"

                AALabel2.Text = QT("&State:", True)
                AACombo.Tag = "State"
                AAExplain.Text = " "
                ' Each DND item is a packet that displays its Name through ToStringName and
                ' carries an Id, which SetComboId uses to select the current state.
                xBrand = New dbPacket()
                xBrand.Value("Name") = QT("On")
                xBrand.Value("Id") = "ON"
                xBrand.ToStringName = "Name"
                AACombo.Items.Add(xBrand)
                xBrand = New dbPacket()
                xBrand.Value("Name") = QT("Off")
                xBrand.Value("Id") = "OFF"
                xBrand.ToStringName = "Name"
                AACombo.Items.Add(xBrand)

                SetComboId(AACombo, m_Config.Value("State", "OFF"))

            Case "VOLUME"

                AALabel2.Text = QT("&Volume", True) & " (%):"
                AATextbox.Tag = "Volume"
                AATextbox.Text = m_Config.Value("Volume", "100")
                AATextbox.Visible = True
                AAExplain.Text = " "

            Case "PREFERRED"

                AAExplain.Text = " "

            Case "FEATURE"

                AALabel.Text = QT("&Device:", True)
                AALabel2.Text = QT("&Feature:", True)
                AATextbox.Tag = "Destination"
                AATextbox.Text = m_Config.Value("Destination")
                AAExplain.Text = " "

            Case "ABSENCE"

                AALabel.Text = QT("&Text:", True)
                AALabel.Visible = True
                AATextbox2.Top = cmbDevice.Top
                AATextbox2.Tag = "Text"
                AATextbox2.Text = m_Config.Value("Text")
                AAExplain.Text = QT("Enter the text to publish or leave blank to cancel")
                cmbDevice.Visible = False

            Case "MESSAGE"

                AALabel.Text = QT("&Destination:", True)
                AALabel.Visible = True
                AALabel2.Text = QT("&Text:", True)
                AATextbox.Tag = "Destination"
                AATextbox.Text = m_Config.Value("Destination")
                AATextbox.Top = cmbDevice.Top
                AATextbox2.Tag = "Text"
                AATextbox2.Text = m_Config.Value("Text")
                AAExplain.Text = ""
                cmbDevice.Visible = False

        End Select
        AATextbox.Visible = Len(AATextbox.Tag) > 0
        AATextbox2.Visible = Len(AATextbox2.Tag) > 0
        AACombo.Visible = Len(AACombo.Tag) > 0
        ' The explanation appears only when the second text box is unused, so ABSENCE and MESSAGE
        ' hide it.
        AAExplain.Visible = Len(AATextbox2.Tag) = 0
        Return
ErrorHandler:
        Common.DealError(Err.Description & "  @  frmEdit.cmbAvailAction_SelectedIndexChanged")
        Resume Next
    End Sub

    Private Sub grdAvailability_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles grdAvailability.SelectionChanged
        On Error GoTo ErrorHandler
        ' Edit and Remove need a selected row, which btn_Click checks again before using
        ' SelectedRows(0).
        btnAvailEdit.Enabled = grdAvailability.SelectedRows.Count > 0
        btnAvailRemove.Enabled = btnAvailEdit.Enabled
        Return
ErrorHandler:
        Common.DealError(Err.Description & "  @  frmEdit.grdAvailability_SelectionChanged")
        Resume Next
    End Sub

    Public Function ShowDialingHelpers( _
    ByVal xConfig As dbPacket) As dbPacket
        On Error GoTo ErrorHandler
        Dim ident As System.Security.Principal.WindowsIdentity = System.Security.Principal.WindowsIdentity.GetCurrent()
        Dim principal As System.Security.Principal.WindowsPrincipal = New System.Security.Principal.WindowsPrincipal(ident)

        Translate(Me)
        Text = QT("Dialing handlers")
        HelpId = frmHelp.HelpPage.PCSettingsDialingHelpers
        pnlDialingHelpers.Visible = True
        Me.Height = pnlDialingHelpers.Height + 90

        OK_Button.Visible = False
        Cancel_Button.Text = QT("&Close")

        ' Non-administrators see the shield icon on the elevation buttons; BCM_SETSHIELD draws
        ' only on buttons that use FlatStyle.System, so that style is set first.
        If Not principal.IsInRole(System.Security.Principal.WindowsBuiltInRole.Administrator) Then
            btnTapiDriver.FlatStyle = FlatStyle.System
            Win32.SendMessage(btnTapiDriver.Handle, Win32.BCM_SETSHIELD, 0, -1)
            btnTapiRequest.FlatStyle = FlatStyle.System
            Win32.SendMessage(btnTapiRequest.Handle, Win32.BCM_SETSHIELD, 0, -1)
            btnCallTo.FlatStyle = FlatStyle.System
            Win32.SendMessage(btnCallTo.Handle, Win32.BCM_SETSHIELD, 0, -1)
            btnLync.FlatStyle = FlatStyle.System
            Win32.SendMessage(btnLync.Handle, Win32.BCM_SETSHIELD, 0, -1)
        End If

        ' btnIENative.Tag holds the Internet handler state as "1" or "0" and is returned as
        ' InternetOn.
        If IsTrue(xConfig.Value("InternetOn")) Then
            btnIENative.Text = QT("Disable")
            btnIENative.Tag = "1"
        Else
            btnIENative.Text = QT("Enable")
            btnIENative.Tag = "0"
        End If

        ' The Lync row is hidden only when the DialingLync branding value (default "1") is false
        ' and the command line lacks "-beta", compared without regard to case.
        If IsFalse(GetBrandingText("DialingLync", "1")) And InStr(Command, "-beta", CompareMethod.Text) = 0 Then
            lPicLync.Visible = False
            lLync.Visible = False
            btnLync.Visible = False
        End If

        DialCheckTimerUI()
        ShowDialogRtl()

        ' OK is hidden, so the dialog always ends through Close, and a new packet holding only
        ' InternetOn is returned whatever the result.
        xConfig = New dbPacket
        xConfig.Value("InternetOn") = btnIENative.Tag
        Return xConfig
ErrorHandler:
        Common.DealError(Err.Description & "  @  frmEdit.ShowDialingHelpers")
        Resume Next
    End Function

    Public Sub ShowDialogRtl()
        On Error GoTo ErrorHandler
        ' Without gTranslate the form keeps its current direction; otherwise a non-zero
        ' RightToLeft also mirrors the layout.
        If gTranslate IsNot Nothing Then RightToLeft = gTranslate.RightToLeft
        If gTranslate IsNot Nothing Then RightToLeftLayout = gTranslate.RightToLeft <> 0
        ShowDialog()
        Return
ErrorHandler:
        Common.DealError(Err.Description & "  @  frmEdit.ShowDialogRtl")
        Resume Next
    End Sub

    Private Sub txtUDeskphone_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtUDeskphone.TextChanged, txtUMobile.TextChanged, txtUDeskphone2.TextChanged
        Dim s As String
        On Error GoTo ErrorHandler
        ' The list is rebuilt from the non-empty numbers in the order desk, second desk, mobile.
        ' The current text is saved and restored because clearing the items would otherwise lose
        ' it.
        s = cmbUCurrentTel.Text
        cmbUCurrentTel.Items.Clear()
        If Len(txtUDeskphone.Text) > 0 Then cmbUCurrentTel.Items.Add(txtUDeskphone.Text)
        If Len(txtUDeskphone2.Text) > 0 Then cmbUCurrentTel.Items.Add(txtUDeskphone2.Text)
        If Len(txtUMobile.Text) > 0 Then cmbUCurrentTel.Items.Add(txtUMobile.Text)
        cmbUCurrentTel.Text = s
        Return
ErrorHandler:
        Common.DealError(Err.Description & "  @  frmEdit.txtU_TextChanged")
        Resume Next
    End Sub

End Class
