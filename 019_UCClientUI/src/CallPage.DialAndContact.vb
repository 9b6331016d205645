' Drives the call page's dial box, in-call DTMF keypad, call switching, duration and contact-time
' display, and contact search. m_Page records which panel is showing ("DIAL", "DIGITS" or
' "ACTIONS"), and KeyPressed uses it to decide whether a typed key becomes a DTMF tone, opens the
' dial box, or is left to the text box. ShowDial stores a command template in pnlDial.Tag with a
' $Tel$ placeholder; makTel_KeyUp fills in the typed number on Return and passes the result to
' ConnectionCommand. Contact search runs gDevice.Search on a thread-pool thread, and BeginInvoke
' then fills the grid on the UI thread, where each name cell's Tag holds a ready-to-run command
' string. Each handler sends errors to DealError with its own location tag and resumes at the next
' statement.
Imports System.Threading
Imports UCClient

Partial Public Class CallPage
    Inherits UserControl

    ''' <summary>
    ''' Turns the overlay into a number-entry page for sCommand (for example "Make call", "Consult"
    ''' or "Pickup") on connection sConnId, and sets up the action buttons as Confirm and Back only.
    ''' </summary>
    Public Sub ShowDial(ByVal sCommand As String, ByVal sConnId As String)
        On Error GoTo PROC_ERR

        ' The template is completed later by makTel_KeyUp; for example "Make call" with an empty
        ' id gives "Makecall($Tel$,ConnectionId=)".
        pnlDial.Tag = Replace(sCommand, " ", "") & "($Tel$,ConnectionId=" & sConnId & ")"
        ' The call timer is stopped while the dial box is up, so the duration label stops updating
        ' here.
        m_Timer.Enabled = False

        ' UCase makes the comparison ignore case, so "Pickup" and "pickup" both get the pickup
        ' prompt.
        If UCase(sCommand) = "PICKUP" Then
            Label14.Text = QT("Enter the number to pickup from.")
        Else
            Label14.Text = QT("Enter the number to dial. This may include numbers (0-9), or extra symbols. (*, #)")
        End If


        With calActions(1)
            .Text = QT(sCommand)
            ' The branding image key is the command with its spaces removed plus "16", so "Make
            ' call" looks up "Makecall16"; "MakeCall16" is used when nothing is found.
            .Image = GetBrandingImage(Replace(sCommand, " ", "") & "16")
            If .Image Is Nothing Then .Image = GetPicture("MakeCall16")
            .Tag = "Confirm()"
            .Visible = True
        End With

        With calActions(2)
            .Text = QT("Back")
            .Image = GetPicture("Back16")
            .Tag = "Back()"
            .Visible = True
        End With

        ' Buttons 3 to 8 are hidden so only Confirm and Back remain on the dial page.
        For n As Integer = 3 To 8
            calActions(n).Visible = False
        Next

        calActionsPanel.Visible = True
        calDigitsPanel.Visible = False
        calRecordPic.Visible = False

        ' The window is brought forward and focused first, so that makTel can actually take focus
        ' below.
        ParentForm.Activate()
        ParentForm.BringToFront()
        Parent.Focus()

        pnlDial.Visible = True
        pnlDial.BringToFront()
        ' Visible reads false while any parent is hidden, so focus is only requested when the
        ' panel is really on screen.
        If pnlDial.Visible Then makTel.Focus()
        ' While m_Page is "DIAL", KeyPressed leaves keystrokes to makTel.
        m_Page = "DIAL"

        Exit Sub

PROC_ERR:
        DealError(Err.Description & "  @  CallPage.ShowDial")
        Resume Next

    End Sub

    Private Sub calActionsDigit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles calActionsDigit1.Click, calActionsDigit2.Click, calActionsDigit3.Click, calActionsDigit4.Click, calActionsDigit5.Click, _
    calActionsDigit6.Click, calActionsDigit7.Click, calActionsDigit8.Click, calActionsDigit9.Click, calActionsDigit0.Click, calActionsDigitH.Click, calActionsDigitS.Click
        On Error GoTo PROC_ERR

        Dim tempChar As String
        ' The last character of the button name picks the key, so calActionsDigit7 sends "7",
        ' calActionsDigitH sends "#" and calActionsDigitS sends "*".
        tempChar = UCase(Strings.Right(sender.name, 1))

        If tempChar = "H" Then tempChar = "#"
        If tempChar = "S" Then tempChar = "*"

        ' The tone is sent first. The digit is then appended to the DtmfDigits value stored on
        ' this connection, so the display shows every digit sent on the call, e.g. "12" becomes
        ' "123".
        m_Device.SendDTMF(m_CurrConnId, tempChar)
        tempChar = CType(m_Device, UCClient.Device).GetConnectionValue(m_CurrConnId, "DtmfDigits") & tempChar
        CType(m_Device, UCClient.Device).SetConnectionValue(m_CurrConnId, "DtmfDigits", tempChar)
        pnlTransparent.Init("Digits: " & tempChar)


        Exit Sub

PROC_ERR:
        DealError(Err.Description & "  @  CallPage.calAction_Click")
        Resume Next

    End Sub

    ''' <summary>
    ''' Hot-key entry point for the page. It only acts when hot keys are accepted, the session has
    ''' the "Control" policy, and the key is a digit, "*", "#" or "+".
    ''' </summary>
    Public Sub KeyPressed(ByVal e As KeyPressEventArgs)
        On Error GoTo PROC_ERR

        ' Appending "" converts the Char to a String so it can go through InStr and Replace.
        Dim tempKey As String = e.KeyChar & ""

        If Not m_AcceptHotKeys Then Exit Sub
        If Not gSession.HasPolicy("Control") Then Exit Sub
        If InStr("01234567890*#+", tempKey) = 0 Then Exit Sub

        ' On the keypad page, keys become DTMF tones. "+" is stripped to an empty string first,
        ' and the digit history is kept on the connection in the same way as for the keypad
        ' buttons.
        If m_Page = "DIGITS" Then

            tempKey = Replace(tempKey, "+", "")
            m_Device.SendDTMF(m_CurrConnId, tempKey)
            tempKey = CType(m_Device, UCClient.Device).GetConnectionValue(m_CurrConnId, "DtmfDigits") & tempKey
            CType(m_Device, UCClient.Device).SetConnectionValue(m_CurrConnId, "DtmfDigits", tempKey)
            pnlTransparent.Init("Digits: " & tempKey)
            e.Handled = True
            Exit Sub

        End If

        If m_Page = "DIAL" Then Exit Sub

        ' With no current connection the key starts a new call; otherwise it opens a consult on
        ' the current connection.
        If Len(m_CurrConnId) = 0 Then
            ShowDial("Make call", "")
        Else
            ShowDial("Consult", m_CurrConnId)
        End If

        ' The dial box is seeded with the pressed key so that typing a number starts the dial
        ' without an extra click. SelectionStart 999 is clamped to the text length, which puts the
        ' caret at the end.
        makTel.Text = tempKey
        makTel.SelectionStart = 999
        makTel.SelectionLength = 0
        makTel.Focus()
        ' Marking the key handled stops it from being processed again by the control that raised
        ' it.
        e.Handled = True

        Exit Sub

PROC_ERR:
        DealError(Err.Description & "  @  CallPage.KeyPressed")
        Resume Next

    End Sub

    'DIAL PAGE
    Private Sub makTel_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles makTel.KeyUp
        On Error GoTo PROC_ERR

        ' On Return the panel closes and the template is completed: commas are removed from the
        ' number, so "0123,456" fills $Tel$ as "0123456".
        If e.KeyCode = Keys.Return Then
            pnlDial.Visible = False
            ConnectionCommand(Replace(pnlDial.Tag, "$Tel$", Replace(makTel.Text, ",", "")))
            makTel.Text = ""
        ElseIf e.KeyCode = Keys.Escape Then
            makTel.Text = ""
            pnlDial.Visible = False
            m_Page = "ACTIONS"
            ' On Escape the action buttons are rebuilt from a clone of the current connection's
            ' Actions sub-packet, which undoes the Confirm/Back layout set by ShowDial.
            If m_CurrConn IsNot Nothing Then RedrawCallActions(m_CurrConn.SubPacket("Actions", True).Clone(""))
        End If

        Exit Sub

PROC_ERR:
        DealError(Err.Description & "  @  CallPage.makTel_KeyUp")
        Resume Next

    End Sub

    Private Sub calActionDigits_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles calActionDigits.Click, calActionActions.Click
        On Error GoTo PROC_ERR

        ' A single handler serves both toggle buttons; the sender name chooses which panel is
        ' shown and sets m_Page to match for KeyPressed.
        Select Case UCase(sender.name)
            Case "CALACTIONDIGITS"
                calActionsPanel.Visible = False
                calDigitsPanel.Visible = True
                calDigitsPanel.BringToFront()
                m_Page = "DIGITS"
            Case Else
                calActionsPanel.Visible = True
                calDigitsPanel.Visible = False
                calActionsPanel.BringToFront()
                m_Page = "ACTIONS"
        End Select

        Exit Sub

PROC_ERR:
        DealError(Err.Description & "  @  CallPage.calActionDigits_Click")
        Resume Next

    End Sub

    Private Sub m_Device_PendingEvent(ByVal Result As dbResult) Handles m_Device.PendingEvent
        On Error GoTo PROC_ERR

        ' The device can raise this event off the UI thread, so the handler re-posts itself to the
        ' UI thread and returns.
        If InvokeRequired Then BeginInvoke(New Delegate_PendingEvent(AddressOf m_Device_PendingEvent), Result) : Exit Sub
        ' Only a finished failure that has error text is shown; successes and pending results are
        ' ignored.
        If Result.Success Or Result.Pending Then Exit Sub

        Dim sText As String = Result.ErrorText
        If Len(sText) = 0 Then Exit Sub

        pnlTransparent.Init(sText)
        Exit Sub

PROC_ERR:
        DealError(Err.Description & " @ CallList.m_Device_PendingEvent")
        Resume Next

    End Sub

    Private Sub calActionsHangup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles calActionsHangup.Click
        On Error GoTo PROC_ERR

        m_Device.Hangup(m_CurrConnId)

        Exit Sub

PROC_ERR:
        DealError(Err.Description & "  @  CallPage.calActionsHangup_Click")
        Resume Next

    End Sub

    Private Sub btnCallLeftRight_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCallRight.Click, btnCallLeft.Click
        On Error GoTo PROC_ERR

        Dim calls As Device = m_Device
        ' Connection indexes are 1-based. Moving left from 1 gives 0, which wraps to
        ' ConnectionsCount; moving right past the last index wraps to 1. With 3 calls: left from 1
        ' goes to 3, right from 3 goes to 1.
        Dim idx As Integer = calls.ConnectionIndex(m_CurrConnId)

        idx += IIf(UCase(sender.name) = "BTNCALLLEFT", -1, 1)
        If idx <= 0 Then idx = calls.ConnectionsCount
        If idx > calls.ConnectionsCount Then idx = 1

        ' Both the connection and its id are updated before Redraw, because the other handlers in
        ' this class read m_CurrConnId.
        m_CurrConn = calls.GetConnection(idx)
        m_CurrConnId = m_CurrConn.Id

        Redraw()
        Exit Sub

PROC_ERR:
        DealError(Err.Description & "  @  CallPage.btnCallLeftRight_Click")
        Resume Next

    End Sub

    Private Sub m_Timer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_Timer.Tick
        On Error GoTo PROC_ERR

        ' CALL ---------------------------------------------------------------------------
        If m_CurrConn Is Nothing Then
            calDuration.Text = ""
            Exit Sub
        End If

        ' Seconds since the connection's "_Time" value (defaulting to Now, which gives 0) are
        ' added to the stored Call\DurationTotal. For example, 90 s elapsed plus a total of 30
        ' shows a duration of 120 s.
        Dim ts As Integer = DateDiff(DateInterval.Second, CDate(m_CurrConn.Value("_Time", Now)), Now)
        ts += m_CurrConn.Value("Call\DurationTotal", 0)
        calDuration.Text = gTranslate.TranslateDuration(ts, 2)

        ' Updated for every call, with or without a contact.
        If LCDPanel IsNot Nothing Then LCDPanel.SetState(conState.Text, calDuration.Text)

        ' CONTACT ------------------------------------------------------------------------
        If m_CurrContact Is Nothing Then
            calTime.Visible = False
            calTimeLabel.Visible = False
            Exit Sub
        End If

        ' The contact's time-zone difference is in hours and defaults to 0, so the local time
        ' shown is Now shifted by that many hours, followed by the zone code.
        Dim nDifference As Integer = m_CurrContact.Value("Location\TimeZone\Difference", 0)

        ' When calTime's Tag is "CODEC", the label text is left untouched.
        If calTime.Tag <> "CODEC" Then
            calTime.Text = DateAdd(DateInterval.Hour, nDifference, Now).ToLongTimeString & " " & m_CurrContact.Value("Location\TimeZone\Code")
        End If

        Exit Sub

PROC_ERR:
        DealError(Err.Description & "  @  CallPage.m_Timer_Tick")
        Resume Next

    End Sub

    Private Sub calContact_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles calContactName.Click, calContactTel.Click
        On Error GoTo PROC_ERR

        ConnectionCommand("Contact")
        Exit Sub

PROC_ERR:
        DealError(Err.Description & "  @  CallPage.calContact_Click")
        Resume Next

    End Sub

    'CONTACT PAGE
    Public Sub conBtnSearch_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles conBtnSearch.Click
        On Error GoTo PROC_ERR

        ' The filter packet carries the search box text as "Who". The grid is cleared at once, so
        ' old rows vanish while the search runs.
        Dim conCriteria As New dbPacket("Filter")
        conCriteria.Value("Who") = conSearch.Text
        conResults.Rows.Clear()
        ' The search runs on a pool thread so the UI stays responsive. conSearch_Search hands the
        ' results back through BeginInvoke.
        ThreadPool.QueueUserWorkItem(AddressOf conSearch_Search, conCriteria)
        Exit Sub

PROC_ERR:
        DealError(Err.Description & " @ CallPage.conBtnSearch_Click")
        Resume Next

    End Sub

    Public Sub conSearch_Search(ByVal state As Object)
        On Error GoTo PROC_ERR
        Dim conCriteria As dbPacket = DirectCast(state, dbPacket)
        ' The search is made against the "COMPANY" scope with the caller's filter packet.
        Dim srcResults As dbResult = gDevice.Search("COMPANY", conCriteria)
        ' Grid rows must be created on the UI thread, so the entity list is marshalled back with
        ' BeginInvoke.
        BeginInvoke(New conSearch_Results_Delegate(AddressOf conSearch_Results), srcResults.Entities)
        Exit Sub
PROC_ERR:
        DealError(Err.Description & " @ CallPage.conSearch_Search")
        Resume Next
    End Sub

    Public Sub conSearch_Results(ByVal xRows As dbPacketList)
        On Error GoTo PROC_ERR

        Dim xRow As dbPacket
        Dim xCell As DataGridViewRow

        For Each xRow In xRows
            xCell = New DataGridViewRow
            xCell.CreateCells(conResults)
            ' The row Tag holds the entity id. conResults_SelectionChanged enables the buttons
            ' only when this is non-empty.
            xCell.Tag = xRow.Id
            xCell.Cells(0).Value = GetBrandingImage("Contact16")
            xCell.Cells(1).Value = xRow.Value("DisplayName")
            ' The name cell's Tag is a full command, e.g. "DoAction(17,DeviceId=3)", which is run
            ' later by clicking the cell or by the Show button.
            xCell.Cells(1).Tag = "DoAction(" & xRow.Id & ",DeviceId=" & xRow.Value("DeviceId") & ")"
            ' The Type value is used when present; otherwise DeviceName is used, and either is
            ' translated.
            xCell.Cells(2).Value = QT(xRow.Value("Type", xRow.Value("DeviceName")))
            xCell.Cells(3).Value = xRow.Value("Town")
            conResults.Rows.Add(xCell)
        Next xRow

        ' The placeholder row has no Tag, so selecting it leaves Show and Add Tel disabled.
        If (conResults.RowCount = 0) Then conResults.Rows.Add(Resources.resBlank, "No results found.")

        conBtnShow.Enabled = False
        conBtnAddTel.Visible = False
        conResults.ClearSelection()
        Exit Sub

PROC_ERR:
        DealError(Err.Description & " @ CallPage.conSearch_Results")
        Resume Next

    End Sub

    Private Sub conResults_CellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles conResults.CellContentClick
        On Error GoTo PROC_ERR

        ' Header clicks arrive with RowIndex -1 and are ignored.
        If e.RowIndex < 0 Then Exit Sub

        ' Only the name column runs the stored command.
        If e.ColumnIndex = 1 Then
            ConnectionCommand(conResults.Rows(e.RowIndex).Cells(e.ColumnIndex).Tag)
        End If

        Exit Sub

PROC_ERR:
        DealError(Err.Description & " @ CallPage.conResults_CellContentClick")
        Resume Next

    End Sub

    Private Sub conResults_SelectionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles conResults.SelectionChanged
        On Error GoTo PROC_ERR

        If conResults.SelectedRows.Count <= 0 Then Exit Sub
        conBtnShow.Enabled = Len(conResults.SelectedRows.Item(0).Tag) > 0
        conBtnAddTel.Enabled = conBtnShow.Enabled

        Exit Sub

PROC_ERR:
        DealError(Err.Description & " @ CallPage.conResults_SelectionChanged")
        Resume Next

    End Sub

    Private Sub conBtnCreate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles conBtnCreate.Click, conBtnCreate2.Click
        On Error GoTo PROC_ERR

        ' conSearch.Tag holds the contact packet that the new contact is built from.
        Dim xContact As dbPacket = conSearch.Tag
        Dim xLocation As dbPacket = xContact.SubPacket("Location", False)

        Dim xHash As New dbValues

        ' Town is filled only for geographic numbers; for mobile and non-geographic numbers it is
        ' left out.
        If IsTrue(xLocation.Value("Mobile")) Or IsTrue(xLocation.Value("NonGeographic")) Then
        Else
            xHash.Value("Town") = xContact.Value("Location\DisplayName")
        End If

        ' The formatted NiceTel is preferred, with the raw Tel as the fallback.
        xHash.Value("Tel") = xContact.Value("NiceTel", xContact.Value("Tel"))

        Dim frmC As frmContact_Deprecated = ShowContact_Deprecated(xHash, ParentForm)
        frmC.AddValues(xHash)
        ' The cancel path is reused to close the create panel and return to the call or empty
        ' view.
        conBtn_Click(conBtnCancel, Nothing)

        Exit Sub

PROC_ERR:
        DealError(Err.Description & " @ CallPage.conBtnCreate_Click")
        Resume Next

    End Sub

    Private Sub conBtnShow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles conBtnShow.Click, conBtnAddTel.Click
        On Error GoTo PROC_ERR

        If conResults.SelectedRows.Count <= 0 Then Exit Sub
        Dim xFilter As dbPacket = conSearch.Tag

        Select Case UCase(sender.name)
            Case "CONBTNADDTEL"
                Dim sTel As String = conResults.SelectedRows.Item(0).Cells(1).Tag
                ' The text after the first "(" and before the first "," is taken, so
                ' "DoAction(17,DeviceId=3)" yields "17". Appending "(" and "," makes sure InStr
                ' always finds a match.
                sTel = Mid(sTel, InStr(sTel & "(", "(") + 1)
                sTel = Strings.Left(sTel, InStr(sTel & ",", ",") - 1)
                conBtn_Click(conBtnCancel, Nothing)
            Case "CONBTNSHOW"
                ' Runs the same command string that a click on the name cell would run.
                ConnectionCommand(conResults.SelectedRows.Item(0).Cells(1).Tag)
        End Select

        Exit Sub

PROC_ERR:
        DealError(Err.Description & " @ CallPage.conBtnShow_Click")
        Resume Next

    End Sub

    Private Sub conBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles conBtnCancel.Click, conBtnCancel2.Click, conBtnFindContact.Click
        On Error GoTo PROC_ERR

        Select Case UCase(sender.name)
            Case "CONBTNCANCEL", "CONBTNCANCEL2"
                pnlCreate.Visible = False
                ' Both cancel buttons return to the current call's view, or to the empty view when
                ' there is no call.
                If m_CurrConn Is Nothing Then ShowNone() Else ShowConn(m_CurrConn)
            Case "CONBTNFINDCONTACT"
                Dim xTel As String = ""
                Dim xGroup As dbPacket = conSearch.Tag
                ' The telephone number is read from the packet kept in conSearch.Tag, if one is
                ' there.
                If xGroup IsNot Nothing Then xTel = xGroup.Value("Tel")
                Select Case UCase(sender.name)
                    Case "CONBTNFINDCONTACT"
                        conSearch.Text = ""
                        conResults.Rows.Clear()
                    Case Else
                        conSearch.Text = Mid(xTel, 1, Math.Max(0, Len(xTel) - 2)) & "*"
                        conBtnSearch_Click(Nothing, Nothing)
                End Select
                conPnlCreate.Visible = False
                conPnlCreate2.Visible = True
                conSearch.Focus()
                ' Setting the form's AcceptButton makes Enter run the contact search while this
                ' page is active.
                ParentForm.AcceptButton = conBtnSearch
        End Select

        Exit Sub

PROC_ERR:
        DealError(Err.Description & " @ CallPage.conBtn_Click")
        Resume Next

    End Sub

    'ACTIONS
    Private Sub conAction_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        On Error GoTo PROC_ERR

        ' The call button returns to the call view; every other action button runs the command
        ' held in its Tag.
        Select Case UCase(sender.name)
            Case "CONACTIONCALL"
                If m_CurrConn Is Nothing Then ShowNone() Else ShowConn(m_CurrConn)
            Case Else
                ConnectionCommand(sender.tag)
        End Select

        Exit Sub

PROC_ERR:
        DealError(Err.Description & " @ CallPage.conAction_Click")
        Resume Next

    End Sub

    Sub Translate()
        On Error GoTo PROC_ERR
        ' Applies translations to every control on this page.
        UCClientUi.Translate(Me)
        Exit Sub
PROC_ERR:
        DealError(Err.Description & "  @  CallPage.Translate")
        Resume Next
    End Sub

    Private Sub calLocation_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles calLocation.Click
        On Error GoTo PROC_ERR

        ' A location Tag longer than 3 characters is sent as a map search query and opened with
        ' the system's default handler.
        If Len(calLocation.Tag) > 3 Then
            Dim s As String = "http://maps.google.com?q=" & calLocation.Tag
            Diagnostics.Process.Start(s)
        End If

        Exit Sub

PROC_ERR:
        DealError(Err.Description & "  @  CallPage.calLocation_Click")
        Resume Next

    End Sub

End Class
