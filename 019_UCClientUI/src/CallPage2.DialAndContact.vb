' Runs the call page's dial panel, DTMF digit entry, keyboard hotkeys, switching between
' connections, the duration timer and the panel for finding or creating a contact. The string
' m_Page records which sub-panel is active ("DIAL", "DIGITS" or "ACTIONS"), and KeyPressed uses it
' to decide whether a typed key becomes a DTMF tone or starts a new dial. conSearch.Tag holds the
' packet of the number being handled, and the create, show and find handlers cast it back.
' Directory searches run on a thread-pool thread and results return to the UI thread through
' BeginInvoke. Device events are marshalled back the same way. Every method uses On Error GoTo
' with Resume Next, so a failing statement is reported through DealError and execution continues
' at the statement after it.
Imports Microsoft.VisualBasic.Strings
Partial Public Class CallPage2
    Inherits System.Windows.Forms.UserControl

    Public Sub RenderContact_Deprecated()
        ' Shows/Renders the contact associated to call
        On Error GoTo Proc_Err
        ' This guard already returns on a missing contact or an empty Id, so the check below only
        ' reloads a contact whose packet has no values (Count of zero).
        If m_CurrContact Is Nothing OrElse Len(m_CurrContact.Id) = 0 Then Exit Sub

        If m_CurrContact Is Nothing OrElse m_CurrContact.Count = 0 Then
            ' Replaces the thin packet with the full CONTACT entity read from the session database
            ' by its Id.
            m_CurrContact = gSession.dbGetEntity("CONTACT", m_CurrContact.Id)
        End If
        ' Turns off hotkeys so KeyPressed ignores typed digits while the contact window or create
        ' panel is shown.
        m_AcceptHotKeys = False

        ' Get the number dialed
        Dim Tel As String = m_CurrContact.Value("Tel", Nothing)

        ' ClassType "CE" and "CI" both open the contact window; any other value, including none,
        ' falls through to the create panel.
        If m_CurrContact.Value("ClassType", Nothing) = "CE" Then
            ' We know this number, open the contact detail, allow modifications
            ShowContact_Deprecated(m_CurrContact, ParentForm)

        ElseIf m_CurrContact.Value("ClassType", Nothing) = "CI" Then
            ' We have seen this number in an inbound call. It is not yet a contact.
            ShowContact_Deprecated(m_CurrContact, ParentForm)

        Else
            ' CR or nothing: A totally unknown number
            ' Render generic choice: Save/No/<Not this time,do not ask again>
            conLblCreate.Text = QT("The number '<1>' was not found. What would you like to do:", False, Tel, "")
            conPnlCreate.Visible = True
            conPnlCreate2.Visible = False
            ' conBtnCreate_Click, conBtnShow_Click and conBtn_Click later read this Tag back as a
            ' dbPacket.
            conSearch.Tag = m_CurrContact ' Copy for easy access to value

            ' Pressing Enter on the parent form now fires conBtnCreate.
            ParentForm.AcceptButton = conBtnCreate
            ' Scroll panel to show panel
            pnlCreate.Visible = True
            pnlCreate.BringToFront()

        End If

        Exit Sub
Proc_Err:
        DealError(Err.Description & " @ modInterface.RenderContact")
        Resume Next
    End Sub

    Public Sub ShowDial(sCommand As String, sConnId As String)
        ' Shows the Dialer window with the next command for dialing
        ' The Dialer assumes there is an active Connection for which it will use the ConnectionId & Number.
        On Error GoTo Proc_Err

        ' Builds the command kept on the panel, with $Tel$ left as a literal token: "Make call"
        ' with an empty id gives "Makecall($Tel$,ConnectionId=)", and "Consult" with id C12 gives
        ' "Consult($Tel$,ConnectionId=C12)".
        pnlMakeCall.Tag = Replace(sCommand, " ", "") & "($Tel$,ConnectionId=" & sConnId & ")"
        ' Stopping the timer halts m_Timer_Tick's duration, time and LCD updates while the dial
        ' panel is open.
        m_Timer.Enabled = False

        ' Compared in upper case, so "Pickup" or "pickup" also selects the pickup prompt.
        If UCase(sCommand) = "PICKUP" Then
            Label2.Text = QT("Enter the number to pickup from.", False, "", "")
        Else
            Label2.Text = QT("Enter the number to dial. This may include numbers (0-9), or extra symbols. (*, #)", False, "", "")
        End If

        With calActions(1)
            .Text = QT(sCommand, False, "", "")
            ' The branding image name is the command without spaces plus "16", for example
            ' "Makecall16"; if no branding image exists, the generic MakeCall16 picture is used.
            .Image = GetBrandingImage(Replace(sCommand, " ", "") & "16")
            If .Image Is Nothing Then .Image = GetPicture("MakeCall16")
            .Tag = "Confirm()" ' Execute this function on click
            .Visible = True
        End With
        With calActions(2)
            .Text = QT("Back", False, "", "")
            .Image = GetPicture("Back16")
            .Tag = "Back()"
            .Visible = True
        End With
        ' Only the confirm and back buttons stay visible; slots 3 to 8 are hidden.
        For i As Integer = 3 To 8
            calActions(i).Visible = False
        Next
        calActionsPanel.Visible = True
        calDigitsPanel.Visible = False
        calRecordPic.Visible = False
        ' Clears the three input fields so nothing from an earlier dial remains.
        makTel.Text = ""
        makFeatTel.Text = ""
        makText.Text = ""
        makTabs.SelectedIndex = 0
        ' The form is activated and brought to the front before the panel is shown, so the focus
        ' call that follows can land on makTel.
        ParentForm.Activate()
        ParentForm.BringToFront()
        Parent.Focus()
        pnlMakeCall.Visible = True
        pnlMakeCall.BringToFront()
        If pnlMakeCall.Visible Then
            makTel.Focus()
        End If
        ' With m_Page set to "DIAL", KeyPressed returns early and typed keys go straight into
        ' makTel.
        m_Page = "DIAL"

        Exit Sub
Proc_Err:
        DealError(Err.Description & "  @  CallPage2.ShowDial")
        Resume Next
    End Sub

    Private Sub calActionsDigit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles calActionsDigitH.Click, calActionsDigit0.Click, calActionsDigitS.Click, calActionsDigit9.Click, calActionsDigit8.Click, calActionsDigit7.Click, calActionsDigit6.Click, calActionsDigit5.Click, calActionsDigit4.Click, calActionsDigit3.Click, calActionsDigit2.Click, calActionsDigit1.Click
        ' This sub/function is also used for the numeric digits
        On Error GoTo Proc_Err
        Dim Digits As String
        ' The digit is the last character of the button name, so calActionsDigit7 gives "7"; the H
        ' and S buttons are mapped to "#" and "*" next.
        Digits = UCase(Strings.Right(sender.name, 1))
        If Digits = "H" Then Digits = "#"
        If Digits = "S" Then Digits = "*"
        ' Add Digits to active call
        m_Device.SendDTMF(m_CurrConnId, Digits)

        ' Add digits to exisiting list
        Digits = CType(m_Device, UCClient.Device).GetConnectionValue(m_CurrConnId, "DtmfDigits") & Digits
        CType(m_Device, UCClient.Device).SetConnectionValue(m_CurrConnId, "DtmfDigits", Digits)
        pnlTransparent.Init("Digits: " & Digits)
        Exit Sub
Proc_Err:
        DealError(Err.Description & "  @  CallPage2.calAction_Click")
        Resume Next
    End Sub

    Sub KeyPressed(ByVal e As KeyPressEventArgs)
        ' Handles the keys pressed when the window does 'not have focus'. 
        ' Does trigger only if the a connection is active.
        ' This is called by MainWindow during Form.KeyPressed event
        On Error GoTo Proc_Err
        Dim Digits As String
        ' A key press carries one character.
        Digits = CStr(e.KeyChar) & ""	' Convert code to string
        ' Nothing happens while hotkeys are turned off, as RenderContact_Deprecated does, or when
        ' the session lacks the Control policy.
        If m_AcceptHotKeys = False Then Exit Sub
        If gSession.HasPolicy("Control") = False Then Exit Sub

        ' 07-01-2013 - Allow hotkeys when there is no active connection

        If InStr("01234567890*#+", Digits) = 0 Then Exit Sub
        ' On the digits page the key is sent as DTMF on the current connection and added to its
        ' DtmfDigits history, in the same way as calActionsDigit_Click.
        If m_Page = "DIGITS" Then
            Digits = Replace(Digits, "+", "") ' Remove the plus sign characters
            ' Add Digits to active call
            m_Device.SendDTMF(m_CurrConnId, Digits)

            ' Add digits to exisiting list
            Digits = CType(m_Device, UCClient.Device).GetConnectionValue(m_CurrConnId, "DtmfDigits") & Digits
            CType(m_Device, UCClient.Device).SetConnectionValue(m_CurrConnId, "DtmfDigits", Digits)
            pnlTransparent.Init("Digits: " & Digits)
            e.Handled = True
            Exit Sub
        ElseIf m_Page = "DIAL" Then
            ' Ignore
            Exit Sub
        ElseIf Len(m_CurrConnId) = 0 Then
            ShowDial("Make call", "")
        Else
            ShowDial("Consult", m_CurrConnId)

        End If
        makTel.Text = Digits
        ' A start index beyond the text length puts the caret at the end, so further typing
        ' appends.
        makTel.SelectionStart = 999
        makTel.SelectionLength = 0
        makTel.Focus()

        e.Handled = True
        Exit Sub
Proc_Err:
        DealError(Err.Description & "  @  CallPage2.KeyPressed")
        Resume Next
    End Sub

    Private Sub mak_KeyUp(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles makTel.KeyUp, makFeatTel.KeyUp, makText.KeyUp
        'Catch Return for all three input fields for the 3 makeCall tabs

        On Error GoTo Proc_Err
        ' Return triggers the action that belongs to the field it was pressed in: dial for makTel,
        ' feature for makFeatTel, search for makText.
        If e.KeyCode = Keys.Return Then
            If sender Is makTel Then
                makDial_Click(Nothing, Nothing)
            ElseIf sender Is makFeatTel Then
                makFeat_Click(Nothing, Nothing)
            ElseIf sender Is makText Then
                makSearch_Click(Nothing, Nothing)

            End If

        ElseIf e.KeyCode = Keys.Escape Then
            ' Escape closes the dial panel and returns to the actions page, redrawing the buttons
            ' from a clone of the connection's Actions subpacket when a connection is selected.
            makTel.Text = ""
            pnlMakeCall.Visible = False
            m_Page = "ACTIONS"
            If m_CurrConn IsNot Nothing Then
                RedrawCallActions(m_CurrConn.SubPacket("Actions", True).Clone(""))
            End If
        End If

        Exit Sub
Proc_Err:
        DealError(Err.Description & "  @  CallPage2.makTel_KeyUp")
        Resume Next
    End Sub

    Private Sub calActionDigits_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles calActionDigits.Click, calActionActions.Click
        ' Switch between calActions and calDigits
        On Error GoTo Proc_Err
        ' The sender's name picks the panel; calActionActions, or any other name, falls to the
        ' actions view.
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
Proc_Err:
        DealError(Err.Description & "  @  CallPage2.calActionDigits_Click")
        Resume Next
    End Sub
    Private Sub m_Device_PendingEvent(ByVal Result As UCClient.dbResult) Handles m_Device.PendingEvent
        ' This event handler gets triggered by Device threads. It results of issued commands
        On Error GoTo Proc_Err
        Dim ErrText As String
        ' The event is raised on device threads, so the handler posts itself onto the UI thread
        ' and returns; the re-posted call runs the Else branch.
        If Me.InvokeRequired Then
            Me.BeginInvoke(New Delegate_PendingEvent(AddressOf m_Device_PendingEvent), Result)
        Else
            ' Only results that neither succeeded nor are still pending, and that carry error
            ' text, are shown in the overlay.
            If Result.Success Or Result.Pending Then Exit Sub
            ErrText = Result.ErrorText
            If Len(ErrText) = 0 Then Exit Sub
            pnlTransparent.Init(ErrText)
        End If
        Exit Sub
Proc_Err:
        DealError(Err.Description & " @ CallList.m_Device_PendingEvent")
        Resume Next
    End Sub

    Private Sub calActionsHangup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles calActionsHangup.Click
        ' Hangup the currently selected call item
        On Error GoTo Proc_Err
        m_Device.Hangup(m_CurrConnId)
        Exit Sub
Proc_Err:
        DealError(Err.Description & "  @  CallPage2.calActionsHangup_Click")
        Resume Next
    End Sub

    Private Sub btnCallLeftRight_Click(sender As Object, e As System.EventArgs) Handles btnCallLeft.Click, btnCallRight.Click
        On Error GoTo Proc_Err
        Dim oDevice As UCClient.Device = m_Device
        ' Connection indexes start at 1.
        Dim iCurr As Integer = oDevice.ConnectionIndex(m_CurrConnId)

        iCurr += IIf(UCase(sender.name) = "BTNCALLLEFT", -1, 1)

        ' Moving past either end wraps around: with 3 connections, Left from index 1 gives 0 and
        ' becomes 3, and Right from index 3 gives 4 and becomes 1.
        If iCurr <= 0 Then iCurr = oDevice.ConnectionsCount
        If iCurr > oDevice.ConnectionsCount Then iCurr = 1

        m_CurrConn = oDevice.GetConnection(iCurr)
        m_CurrConnId = m_CurrConn.Id
        Redraw()
        Exit Sub
Proc_Err:
        DealError(Err.Description & "  @  CallPage2.btnCallLeftRight_Click")
        Resume Next
    End Sub

    Private Sub m_Timer_Tick(sender As System.Object, e As System.EventArgs) Handles m_Timer.Tick
        On Error GoTo Proc_Err
        Dim iDiff As Integer ' seconds
        If m_CurrConn Is Nothing Then
            calDuration.Text = ""
            Exit Sub
        Else
            ' Seconds since the connection's _Time value, which defaults to now and so gives 0,
            ' plus Call\DurationTotal; for example, 90 seconds elapsed plus a total of 30 shows
            ' 120 seconds, formatted by TranslateDuration.
            iDiff = DateDiff(DateInterval.Second, CType(m_CurrConn.Value("_Time", Now()), Date), Now)
            iDiff += m_CurrConn.Value("Call\DurationTotal", 0)
            calDuration.Text = gTranslate.TranslateDuration(iDiff, 2, True)
        End If


        ' Without a contact the time labels are hidden and the tick returns before the LCD update.
        If m_CurrContact Is Nothing Then
            calTime.Visible = False
            calTimeLabel.Visible = False
            Exit Sub
        Else
            ' The contact's time-zone difference is added in hours to local time; for example, a
            ' difference of -5 at 14:00 local shows 09:00:00 followed by the zone code.
            iDiff = m_CurrContact.Value("Location\TimeZone\Difference", 0)
            ' While calTime.Tag is "CODEC" the label keeps its other content and is not
            ' overwritten.
            If calTime.Tag <> "CODEC" Then
                calTime.Text = DateAdd(DateInterval.Hour, iDiff, Now).ToLongTimeString() & " " & m_CurrContact.Value("Location\TimeZone\Code", Nothing)
            End If
        End If
        If LCDPanel IsNot Nothing Then LCDPanel.SetState(conState.Text, calDuration.Text)
        Exit Sub
Proc_Err:
        DealError(Err.Description & "  @  CallPage2.m_Timer_Tick")
        Resume Next
    End Sub

    Private Sub calContact_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles calContactTel.Click, calContactName.Click
        ' Trigger the default contact action
        On Error GoTo Proc_Err
        ConnectionCommand("Contact")
        Exit Sub
Proc_Err:
        DealError(Err.Description & "  @  CallPage2.calContact_Click")
        Resume Next
    End Sub


    Sub conBtnSearch_Click(sender As Object, e As EventArgs) Handles conBtnSearch.Click
        ' Search for the name entered
        On Error GoTo Proc_Err
        ' Builds a filter packet whose Who value is the search text; the grid is cleared before
        ' the worker is queued, so results fill an empty grid.
        Dim oFilter As New UCClient.dbPacket("Filter")
        oFilter.Value("Who", Nothing) = conSearch.Text

        conResults.Rows.Clear()

        System.Threading.ThreadPool.QueueUserWorkItem(AddressOf conSearch_Search, oFilter)
        ' Window results will be rendered during conSearch_Results
        Exit Sub
Proc_Err:
        DealError(Err.Description & " @ CallPage2.conBtnSearch_Click")
        Resume Next
    End Sub
    ''' <summary>
    ''' Runs on a thread-pool thread: searches COMPANY with the filter, then passes the entities to
    ''' conSearch_Results via BeginInvoke because the grid must be changed on the UI thread.
    ''' </summary>
    Sub conSearch_Search(state As Object)
        ' Worker thread to search directory and return results through UI thread
        On Error GoTo Proc_Err
        Dim oFilter As UCClient.dbPacket = CType(state, UCClient.dbPacket)
        Dim oResult As UCClient.dbResult = gDevice.Search("COMPANY", oFilter)
        Me.BeginInvoke(New conSearch_Results_Delegate(AddressOf conSearch_Results), oResult.Entities)
        Exit Sub
Proc_Err:
        DealError(Err.Description & " @ CallPage2.conSearch_Search")
        Resume Next
    End Sub
    Sub conSearch_Results(xRows As UCClient.dbPacketList)
        On Error GoTo Proc_Err
        ' Show result of search
        Dim oRow As DataGridViewRow
        For Each o As UCClient.dbPacket In xRows
            oRow = New DataGridViewRow
            oRow.CreateCells(conResults)
            ' The row Tag holds the entity Id, and conResults_SelectionChanged uses it to enable
            ' the buttons.
            oRow.Tag = o.Id  ' UNIQUE Entry ID

            oRow.Cells(0).Value = GetBrandingImage("Contact16")
            oRow.Cells(1).Value = o.Value("DisplayName", Nothing)
            ' The name cell holds a command for ConnectionCommand; for example, Id 42 with
            ' DeviceId 7 gives "DoAction(42,DeviceId=7)".
            oRow.Cells(1).Tag = "DoAction(" & o.Id & ",DeviceId=" & o.Value("DeviceId", Nothing) & ")"

            ' Shows the Type value, or DeviceName when Type is absent, run through QT.
            oRow.Cells(2).Value = QT(o.Value("Type", o.Value("DeviceName", Nothing)), False, "", "")
            oRow.Cells(3).Value = o.Value("Town", Nothing)
            conResults.Rows.Add(oRow)
        Next
        If conResults.RowCount = 0 Then
            ' The placeholder row has no Tag, so selecting it leaves the Show button disabled.
            conResults.Rows.Add(Resources.resBlank, "No results found.")
        End If
        ' Buttons stay disabled until the user selects a row.
        conBtnShow.Enabled = False
        conBtnAddTel.Visible = False
        conResults.ClearSelection()
        Exit Sub
Proc_Err:
        DealError(Err.Description & " @ CallPage2.conSearch_Results")
        Resume Next
    End Sub

    Private Sub conResults_CellContentClick(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles conResults.CellContentClick
        On Error GoTo Proc_Err
        ' Header clicks report row index -1 and are ignored; only the name column runs its
        ' command.
        If e.RowIndex < 0 Then Exit Sub
        If e.ColumnIndex = 1 Then
            ConnectionCommand(conResults.Rows(e.RowIndex).Cells(e.ColumnIndex).Tag)
        End If
        Exit Sub
Proc_Err:
        DealError(Err.Description & " @ CallPage2.conResults_CellContentClick")
        Resume Next
    End Sub

    Private Sub conResults_SelectionChanged(sender As Object, e As EventArgs) Handles conResults.SelectionChanged
        'Problem: This action gets triggered multiple time!
        On Error GoTo Proc_Err
        If conResults.SelectedRows.Count <= 0 Then Exit Sub
        ' Show is enabled only for a row with a non-empty Tag, meaning a real result and not the
        ' placeholder; AddTel follows the same state.
        conBtnShow.Enabled = (Len(conResults.SelectedRows(0).Tag) > 0)
        conBtnAddTel.Enabled = conBtnShow.Enabled
        Exit Sub
Proc_Err:
        DealError(Err.Description & " @ CallPage2.conResults_SelectionChanged")
        Resume Next
    End Sub

    Private Sub conBtnCreate_Click(sender As Object, e As EventArgs) Handles conBtnCreate.Click, conBtnCreate2.Click
        ' Create new contact based on search parameters entered
        On Error GoTo Proc_Err
        ' Reads the packet stored in conSearch.Tag by RenderContact_Deprecated.
        Dim oFilter As UCClient.dbPacket = CType(conSearch.Tag, UCClient.dbPacket)
        Dim oLocFilter As UCClient.dbPacket = oFilter.SubPacket("Location", False)
        Dim xValues As New UCClient.dbValues
        With xValues
            ' When the Location is flagged Mobile or NonGeographic, Town is left unset; otherwise
            ' Town is taken from Location\DisplayName.
            If IsTrue(oLocFilter.Value("Mobile", Nothing)) Or IsTrue(oLocFilter.Value("NonGeographic", Nothing)) Then
                ' The Location is a non geo entity (clear location) or a mobile network (guess based on 
                ' DEFAULT the local position
            Else
                ' Just pass through Location (encoded like "Location\DisplayName")
                .Value("Town", Nothing) = oFilter.Value("Location\DisplayName", Nothing)
            End If
            ' Tel prefers the formatted NiceTel value and falls back to the raw Tel.
            .Value("Tel", Nothing) = oFilter.Value("NiceTel", oFilter.Value("Tel", Nothing))

        End With
        ' The values are passed when the contact window opens and are added to it again;
        ' afterwards the create panel is closed through the Cancel path.
        Dim oShow As frmContact_Deprecated = ShowContact_Deprecated(xValues, ParentForm)
        oShow.AddValues(xValues)
        conBtn_Click(conBtnCancel, Nothing)
        Exit Sub
Proc_Err:
        DealError(Err.Description & " @ CallPage2.conBtnCreate_Click")
        Resume Next
    End Sub
    Private Sub conBtnShow_Click(sender As Object, e As EventArgs) Handles conBtnShow.Click, conBtnAddTel.Click
        ' Render the panel
        On Error GoTo Proc_Err
        If conResults.SelectedRows.Count <= 0 Then Exit Sub
        Dim oFilter As UCClient.dbPacket = CType(conSearch.Tag, UCClient.dbPacket)
        Dim sId As String

        Select Case UCase(sender.name)
            Case "CONBTNADDTEL"
                ' Add new telephone number (or reconfigure)
                sId = conResults.SelectedRows(0).Cells(1).Tag
                ' Keeps the command's first argument: "DoAction(42,DeviceId=7)" becomes
                ' "42,DeviceId=7)" after the "(" and then "42" before the ",". The panel is then
                ' closed through the Cancel path.
                sId = Mid(sId, InStr(sId & "(", "(") + 1)
                sId = Strings.Left(sId, InStr(sId & ",", ",") - 1)
                conBtn_Click(conBtnCancel, Nothing)
            Case "CONBTNSHOW"
                ConnectionCommand(conResults.SelectedRows(0).Cells(1).Tag)
        End Select
        Exit Sub
Proc_Err:
        DealError(Err.Description & " @ CallPage2.conBtnShow_Click")
        Resume Next
    End Sub


    Private Sub conBtn_Click(sender As Object, e As EventArgs) Handles conBtnCancel.Click, conBtnFindContact.Click, conBtnCancel2.Click
        ' Cancels the create contact popup
        On Error GoTo Proc_Err
        Select Case UCase(sender.name)
            Case "CONBTNCANCEL", "CONBTNCANCEL2"
                ' Closing the create panel returns to the no-call view or to the current
                ' connection's view.
                pnlCreate.Visible = False ' Used by ctlContact for the create new contact popup
                If m_CurrConn Is Nothing Then
                    ShowNone()
                Else
                    ShowConn(m_CurrConn)
                End If
            Case "CONBTNFINDCONTACT" ' Button 'More choices'
                Dim sTel As String = ""
                Dim oFilter As UCClient.dbPacket = CType(conSearch.Tag, UCClient.dbPacket)
                ' The stored number is read only when a packet is present in conSearch.Tag.
                If Not oFilter Is Nothing Then sTel = oFilter.Value("Tel", Nothing)
                Select Case UCase(sender.name)
                    Case "CONBTNFINDCONTACT"
                        conSearch.Text = ""
                        conResults.Rows.Clear()
                    Case Else
                        conSearch.Text = Mid(sTel, 1, Math.Max(0, Len(sTel) - 2)) + "*"
                        conBtnSearch_Click(Nothing, Nothing)
                End Select
                ' Switches from the first create panel to the search panel and puts the cursor in
                ' the search box.
                conPnlCreate.Visible = False
                conPnlCreate2.Visible = True
                conSearch.Focus()

        End Select
        Exit Sub
Proc_Err:
        DealError(Err.Description & " @ CallPage2.conBtn_Click")
        Resume Next
    End Sub
End Class
