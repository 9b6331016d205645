' Drives the call page's action area: ShowNone resets the page to an idle "no call" state,
' RedrawCallActions turns action packets into the numbered calActions buttons, and every button
' click passes that button's Tag string to ConnectionCommand, which parses it and calls the
' matching m_Device method. The Tag strings, written as a verb optionally followed by "(" and
' parameters, are what links drawing to execution. Device events update m_CurrConnId under a lock
' on mrEvent and then call Redraw, and RingTimer_Tick flashes the status picture while ringing or
' held. Each method reports errors through DealError and then uses Resume Next, so a failing
' statement is skipped and the rest of the method still runs.
Imports UCClient


Partial Public Class CallPage2
    Inherits System.Windows.Forms.UserControl

    ' NOTE: DO NOT RENAME
    ' Devices have been superceded by Connections.  It is a future compatibility risk
    ' to change the variables named as per the Device Controls 1.x.

    ' End Note

    Public Sub ShowNone()
        On Error GoTo vbErrorHandler

        ' When called from a thread other than the control's own, the method queues itself on the
        ' UI thread with BeginInvoke and returns at once, so the reset happens asynchronously.
        If InvokeRequired Then
            BeginInvoke(New Delegate_ShowNone(AddressOf ShowNone))

        Else
            m_AcceptHotKeys = True
            m_Timer.Enabled = False
            calContactName.Text = QT("(No call)", False, "", "")
            calContactTel.Text = ""
            ' In right-to-left layouts the info panel starts just right of the actions panel and
            ' fills to the control's edge minus 2; otherwise it starts at x=3 and ends 2 pixels
            ' before the actions panel, so an actions panel at Left=400 gives a width of
            ' 400-3-2=395.
            If gTranslate.RightToLeft Then
                pnlInfo.Location = New Point(calActionsPanel.Right + 1, 60)
                pnlInfo.Size = New Size(Width - (pnlInfo.Left) - 2, 100)
            Else
                pnlInfo.Location = New Point(3, 60)
                pnlInfo.Size = New Size(calActionsPanel.Left() - pnlInfo.Left - 2, 100)

            End If
            pnlInfo.BringToFront()
            calRecordPic.Visible = False
            calLocal.Text = ""
            calLocalLabel.Text = ""
            calDuration.Text = ""
            calDirection.Text = QT("(None)", False, "", "")
            setCallLocation(QT("None", False, "", ""), 0, 0)
            conState.Text = ""
            calNotes.Text = ""
            calPicture.Image = Resources.resBlank
            calContactPic.Image = Resources.resBlank
            calTime.Visible = False
            calTimeLabel.Visible = False
            calWeb.Visible = False
            calWebLabel.Visible = False
            calType.Visible = False
            calTypeLabel.Visible = False
            ' Clearing the current contact before RedrawCallActions means no contact actions are
            ' merged, so the empty packet yields only the Make call and Pickup defaults, and only
            ' where the Control policy is held.
            m_CurrConn = Nothing
            m_CurrContact = Nothing
            pnlPicture.Visible = False
            pnlMakeCall.Visible = False
            m_Page = ""
            If Not LCDPanel Is Nothing Then LCDPanel.SetState("", 0)
            RedrawCallActions(New dbPacket)

            RaiseAction("menu(MainMenu)", Nothing)
        End If
        Exit Sub

vbErrorHandler:
        DealError(Err.Description & "  @  basInterface.ShowNone")
        Resume Next
    End Sub
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
    Public Sub RedrawCallActions(xActions As dbPacket)
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
        Dim NoneFlag As Boolean = False

        On Error GoTo vbErrorHandler

        Dim myCount, myIndex As Integer

        'Update the local Actions

        Dim xChildInfo As dbPacket
        Dim xAction As dbPacket
        Dim xcustom As dbPacket
        Dim myAction As Button


        ' Populate from the Connection Actions

        myCount = 1
        Dim myNone As Boolean = True

        ' The optional answer, hangup and hold buttons lose their tags first, so each is enabled
        ' further down only if this pass finds a matching action.
        If AnswerButton IsNot Nothing Then AnswerButton.Tag = ""
        If HangupButton IsNot Nothing Then HangupButton.Tag = ""
        If HoldButton IsNot Nothing Then HoldButton.Tag = ""

        If Not m_CurrContact Is Nothing Then
            For Each xChildInfo In m_CurrContact.SubPacket("Data", False).SubPackets
                For Each xAction In xChildInfo.SubPacket("Actions", False).SubPackets
                    ' An action with no Picture of its own takes the Icon of the data packet it
                    ' came from, or "CRM16" if that packet has none.
                    If Len(xAction.Value("Picture", Nothing)) = 0 Then xAction.Value("Picture", Nothing) = xChildInfo.Value("Icon", "CRM16")
                    ' Contact actions are appended to the packet the caller passed in, so they are
                    ' drawn together with the connection actions.
                    xActions.Append(xAction)
                    myNone = False
                Next
            Next
            If myNone Then
                ' The "New contact" fallback appears only when no contact actions were found, both
                ' branding flags HideInternalAb and ReadOnlyAb are 0, and the contact's ClassType
                ' is neither CI nor CU.
                If GetBrandingInteger("HideInternalAb", 0) = 0 And GetBrandingInteger("ReadOnlyAb", 0) = 0 Then
                    Select Case UCase(m_CurrContact.Value("ClassType"))
                        Case "CI", "CU"

                        Case Else
                            xAction = New dbPacket("ShowAction", "Text=New contact,Picture=ContactNew16")
                            xAction.Value("Action") = "DeviceAction(Action=CreateContact)"
                            xActions.Append(xAction)
                    End Select
                End If
            End If
        End If

        calActionDigits.Tag = ""
        ' Only sub-packets whose name contains "Action", compared without regard to case, become
        ' buttons; all others are passed over.
        For Each xInfo As dbPacket In xActions.SubPackets
            If InStr(xInfo.Name, "Action", CompareMethod.Text) = 0 Then
                ''''''''''''''''''''''''''''''''''''
                ' Not an action packet.....
                ''''''''''''''''''''''''''''''''''''

            Else
                ''''''''''''''''''''''''''''''''''''
                ' An action - draw it
                ''''''''''''''''''''''''''''''''''''

                myAction = calActions(myCount)
                ' The slot is filled before the policy checks, and a skipped action does not
                ' advance myCount, so the next action overwrites that same slot.
                myAction.Text = QT(xInfo.Value("Text"), False, "", "")
                myAction.Image = Resources.GetPicture(xInfo.Value("Picture"))
                myAction.Tag = xInfo.Value("Action")
                ' Deflect actions need the Pickup policy, and any tag not starting with "DEVICE"
                ' needs the Control policy; without these the action is not drawn.
                If UCase(Strings.Left(myAction.Tag, 16)) = "MAKECALL(DEFLECT" Then
                    If gSession.HasPolicy("Pickup") = False Then Continue For
                End If
                If UCase(Strings.Left(myAction.Tag, 6)) <> "DEVICE" Then
                    If gSession.HasPolicy("Control") = False Then Continue For
                End If

                ' A SendDigits action takes no slot; its tag goes on calActionDigits, which is
                ' shown later only if DTMF capability is also present.
                If UCase(Strings.Left(myAction.Tag, 11)) = "SENDDIGITS(" Then
                    calActionDigits.Tag = myAction.Tag
                Else
                    If UCase(Strings.Left(myAction.Tag, 7)) = "ANSWER(" Then
                        If AnswerButton IsNot Nothing Then AnswerButton.Tag = myAction.Tag

                    End If
                    ' The hangup tag is also stored on calActionsHangup, so that control can issue
                    ' the same command.
                    If UCase(Strings.Left(myAction.Tag, 7)) = "HANGUP(" Then
                        calActionsHangup.Tag = myAction.Tag
                        If HangupButton IsNot Nothing Then HangupButton.Tag = myAction.Tag
                    End If
                    If UCase(Strings.Left(myAction.Tag, 5)) = "HOLD(" Then
                        If HoldButton IsNot Nothing Then HoldButton.Tag = myAction.Tag
                    ElseIf UCase(Strings.Left(myAction.Tag, 7)) = "UNHOLD(" Then
                        If HoldButton IsNot Nothing Then HoldButton.Tag = myAction.Tag
                    End If

                    myAction.Visible = True
                    myAction = Nothing

                    myCount += 1
                    ' Slots are used from index 1, and the loop stops once myCount passes
                    ' UBound(calActions); with an upper bound of 8, the eighth button leaves
                    ' myCount at 9 and the loop ends.
                    If myCount > UBound(calActions) Then Exit For


                End If
            End If
        Next

        If xActions.Valid() And NoneFlag Then
            For Each xcustom In Common.xCombinedSettings.SubPacket("User\Events\Applications", False).SubPackets
                Select Case UCase(xcustom.Value("Id"))
                    Case "BUTTON"
                        myAction = calActions(myCount)
                        myAction.Text = xcustom.Value("Text")
                        myAction.Image = Resources.GetPicture("CustomEvent16")
                        myAction.Tag = "Custom(" & xcustom.Name & ")"
                        myAction.Visible = True
                        myAction = Nothing

                        myCount += 1
                        If myCount > UBound(calActions) Then Exit For
                End Select
            Next
        End If


        ' A shortcut button is enabled only when this pass gave it a non-empty tag.
        If AnswerButton IsNot Nothing Then AnswerButton.Enabled = Len(AnswerButton.Tag) > 0
        If HangupButton IsNot Nothing Then HangupButton.Enabled = Len(HangupButton.Tag) > 0
        If HoldButton IsNot Nothing Then HoldButton.Enabled = Len(HoldButton.Tag) > 0

        Application.DoEvents()

        ' If myCount is still 1, no action button was drawn, so with Control policy slot 1 becomes
        ' Make call and slot 2 Pickup, shown only when the Pickup capability is true (default
        ' "1"); myCount becomes 3 so the hiding loop starts after them.
        If myCount = 1 And gSession.HasPolicy("Control") Then
            ' If there are no actions and we have control - add make call options
            myAction = calActions(1)
            myAction.Text = QT("Make call", False, "", "")
            myAction.Image = Resources.GetPicture("MakeCall16")
            myAction.Tag = "MakeCall"
            myAction.Visible = True
            myAction = Nothing

            myAction = calActions(2)
            myAction.Text = QT("Pickup", False, "", "")
            myAction.Image = Resources.GetPicture("Pickup16")
            myAction.Tag = "Pickup"
            myAction.Visible = IsTrue(m_Caps("Pickup", "1"))
            myAction = Nothing
            myCount = 3
        End If

        ' Clear remaining actions
        For myIndex = myCount To 8
            ' Every slot from myCount up to 8 is hidden, so buttons left from an earlier call do
            ' not linger.
            calActions(myIndex).Visible = False
        Next

        ' reveal CallActionPanel and dock control
        calActionsPanel.Visible = True
        calDigitsPanel.Visible = False
        m_Page = "ACTIONS"

        calActionDigits.Visible = Len(calActionDigits.Tag) > 0 And IsTrue(m_Caps("Dtmf", "1"))

        ' The left and right arrows appear only when the device reports more than one connection;
        ' ConnectionsCount is reached through a late-bound call on CObj(m_Device).
        If CObj(m_Device).ConnectionsCount > 1 Then
            btnCallRight.Visible = True
            btnCallLeft.Visible = True
            btnCallRight.BringToFront()
            btnCallLeft.BringToFront()

        Else

            btnCallRight.Visible = False
            btnCallLeft.Visible = False

        End If

        Exit Sub

vbErrorHandler:
        DealError(Err.Description & "  @  basInterface.RedrawCallActions")
        Resume Next
    End Sub

    Private Sub m_Device_DeviceEvent(Packet As dbPacket) Handles m_Device.DeviceEvent
        Dim sLastState As String

        On Error GoTo vbErrorHandler

        ' The lock on mrEvent keeps device events from updating m_CurrConnId and redrawing at the
        ' same time.
        SyncLock mrEvent

            Select Case UCase(Packet.Value("Event"))
                Case ""

                Case "CONNECTIONUPDATE", "CONNECTIONREMOVE", "CONNECTIONCOMPLETE"
                    sLastState = Packet.Value("State")
                    ' Dialing, ringback, dialback and connected states always make this event's
                    ' connection the current one; any other state takes it only when no current
                    ' connection is set, so a second ringing call does not replace an active one.
                    Select Case sLastState
                        Case "DIALING", "RINGBACK", "DIALBACK"
                            m_CurrConnId = Packet.Id

                        Case "CONNECTED"
                            m_CurrConnId = Packet.Id
                    End Select
                    If Len(m_CurrConnId) = 0 Then m_CurrConnId = Packet.Id
                    Redraw()

            End Select

        End SyncLock
        Exit Sub

vbErrorHandler:
        DealError(Err.Description & "  @  CallPage2.m_Device_DeviceEvent")
        Resume Next

    End Sub

    Public Sub RingTimer_Tick(ByVal Quarter As Integer)

        On Error GoTo vbErrorHandler

        ' Quarter selects a step in the flash cycle: ringing shows the state picture at 0 and the
        ' UNKNOWN picture at 2, leaving 1 and 3 unchanged, while held swaps pictures on every
        ' quarter; other states are left alone.
        Select Case m_CurrState
            Case "RINGING"
                Select Case Quarter
                    Case 0
                        calPicture.Image = EntityPicture("DEVICE", m_CurrState, 0)
                    Case 1

                    Case 2
                        calPicture.Image = EntityPicture("DEVICE", "UNKNOWN", 0)
                End Select

            Case "HELD"
                Select Case Quarter
                    Case 0, 2
                        calPicture.Image = EntityPicture("DEVICE", m_CurrState, 0)
                    Case 1, 3
                        calPicture.Image = EntityPicture("DEVICE", "UNKNOWN", 0)
                End Select
        End Select

        Exit Sub

vbErrorHandler:
        DealError(Err.Description & "  @  CallPage2.RingTimer_Tick")
        Resume Next

    End Sub

    ''' <summary>
    ''' All eight action buttons share this handler; the clicked button's Tag, read late-bound, is
    ''' the command string.
    ''' </summary>
    Private Sub calAction_Click(sender As Object, e As EventArgs) Handles calAction8.Click, calAction7.Click, calAction6.Click, calAction5.Click, calAction4.Click, calAction3.Click, calAction2.Click, calAction1.Click

        On Error GoTo vbErrorHandler

        ConnectionCommand(sender.tag)

        Exit Sub

vbErrorHandler:
        DealError(Err.Description & "  @  CallPage2.calAction_Click")
        Resume Next

    End Sub

    Public Sub ConnectionCommand(ByVal sCommand As String)
        ' Run a command on the system (based on the selected command button tag)

        On Error GoTo vbErrorHandler

        Dim sAction As String
        Dim sConnectionId As String
        Dim sHeldConnId As String
        Dim sReturn As String
        Dim xPacket As dbPacket
        Dim obj As Object

        sReturn = ""

        ' Hidden or cleared buttons carry an empty tag, so such clicks and any command issued
        ' without a device do nothing.
        If Len(sCommand) = 0 Then Exit Sub

        If m_Device Is Nothing Then Exit Sub
        sAction = sCommand

        sConnectionId = GetParam(sCommand, "ConnectionId")
        ' Only the text before the first comma is kept, so a ConnectionId value of "a1,b2" becomes
        ' "a1".
        sConnectionId = (Strings.Left(sConnectionId, InStr(sConnectionId & ",", ",") - 1))

        ' The MakeCall variants for consult, conference, transfer and deflect are rewritten to
        ' bare verbs with no "(", so they reach their cases with an empty sReturn and open the
        ' dial panel instead.
        If UCase(Strings.Left(sAction, 16)) = "MAKECALL(CONSULT" Then sAction = "Consult"
        If UCase(Strings.Left(sAction, 19)) = "MAKECALL(CONFERENCE" Then sAction = "Consult"
        If UCase(Strings.Left(sAction, 17)) = "MAKECALL(TRANSFER" Then sAction = "Transfer"
        If UCase(Strings.Left(sAction, 16)) = "MAKECALL(DEFLECT" Then sAction = "Deflect"

        ' sReturn is the text after the first "(" up to any comma, and sAction is the text before
        ' it; for "Custom(Name)" that gives sAction "Custom" and sReturn "Name)", and the Custom
        ' case strips the ")". With no "(", as in "Consult", sReturn is empty.
        sReturn = Mid(sAction, InStr(sAction & "(", "(") + 1)
        sReturn = Strings.Left(sReturn, InStr(sReturn & ",", ",") - 1)
        sAction = Strings.Left(sAction, InStr(sAction & "(", "(") - 1)

        sHeldConnId = GetParam(sCommand, "HeldConnectionId")

        Select Case UCase(sAction)

            Case "CUSTOM"
                xPacket = Common.xCombinedSettings.SubPacket("User\Events\Applications\" & Replace(sReturn, ")", ""), False)
                If xPacket Is Nothing Then Exit Sub
                If Not xPacket.Valid Then Exit Sub
                ' The custom application runs with the connection looked up by the parsed
                ' ConnectionId on m_Device, cast to Device.
                DoAppAction(xPacket.Value("Text"), xPacket, CType(m_Device, Device).GetConnection(sConnectionId))

            Case "DEVICEACTION"
                obj = AccountManagementGlobal.GetDevice(GetParam(sCommand, "DeviceId"))
                ' If no device matches the DeviceId parameter, the action runs on gDevice instead.
                If obj Is Nothing Then obj = gDevice
                obj.DoAction(GetParam(sCommand, "Action"), GetParam(sCommand, "ContactId"), m_CurrContact)

            Case "MULTIACTION"
                gTrayMenu.RaiseAction(sCommand, New dbPacket)

            Case "MAKECALL"
                If Len(sReturn) = 0 Then
                    ShowDial("Make call", "")
                Else
                    m_Device.MakeCall(sReturn, "")
                End If

            Case "FEATURE"
                m_Device.Feature("MakeCall", sReturn)

            Case "CONSULT"
                If Len(sReturn) = 0 Then
                    ShowDial("Consult", sConnectionId)
                Else
                    m_Device.SetupTransfer(sConnectionId, sReturn)
                End If

            Case "DEFLECT"
                If Len(sReturn) = 0 Then
                    ShowDial("Deflect", sConnectionId)
                Else
                    m_Device.Deflect(sConnectionId, sReturn)
                End If

            Case "TRANSFER"
                If Len(sReturn) = 0 Then
                    ShowDial("Transfer", sConnectionId)
                Else
                    m_Device.TransferBlind(sConnectionId, sReturn)
                End If

            Case "PICKUP"
                If Len(sReturn) = 0 Then
                    ShowDial("Pickup", "")
                Else
                    m_Device.Pickup(sReturn)
                End If

            Case "ANSWER"
                m_Device.Answer(sConnectionId)

            Case "HANGUP"
                m_Device.Hangup(sConnectionId)

            Case "HOLD"
                m_Device.Hold(sConnectionId)

            Case "UNHOLD"
                m_Device.Unhold(sConnectionId)

            Case "COMPLETE"
                ' Complete, Cancel and Conference act on a pair: the held connection from
                ' HeldConnectionId and the current one from ConnectionId.
                m_Device.TransferComplete(sHeldConnId, sConnectionId)

            Case "CANCEL"
                m_Device.TransferCancel(sHeldConnId, sConnectionId)

            Case "CONFERENCE"
                m_Device.ConferenceComplete(sHeldConnId, sConnectionId)

            Case "CONFIRM"
                ' The dial panel's Tag holds the pending command with a "$Tel$" placeholder; the
                ' typed number, with commas removed so "0123,456" becomes "0123456", is put in its
                ' place, and the result runs through this method again before the entry box is
                ' cleared.
                pnlMakeCall.Visible = False
                ConnectionCommand(Replace(pnlMakeCall.Tag, "$Tel$", Replace(makTel.Text, ",", "")))
                makTel.Text = ""

            Case "BACK"
                ' Back closes the dial panel and redraws, which brings back the actions for the
                ' current state.
                pnlMakeCall.Visible = False
                Redraw()

            Case "CONTACT"

            Case "SENDDIGITS"
                calActionDigits_Click(calActionDigits, Nothing)

            Case Else
                sAction = sAction

        End Select

        Exit Sub

vbErrorHandler:
        DealError(Err.Description & "  @  CallPage2.ConnectionCommand")
        Resume Next

    End Sub
End Class
