' Builds the call page's action buttons and carries out the commands they hold. RedrawCallActions
' gathers actions from the current contact's data, plus custom "Button" applications from user
' settings. It fills the calActions slots with them, copies Answer, Hangup and Hold commands onto
' the dedicated buttons, and hides the unused slots. Each slot's Tag is a command string such as
' "Hangup(ConnectionId=...)"; a click passes it to ConnectionCommand, which splits it into a verb
' and a first parameter and calls the device. Device connection events update m_CurrConnId under a
' lock and then redraw, while RingTimer_Tick flashes the call picture for ringing and held calls.
Imports UCClient

Partial Public Class CallPage
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' xActions is appended to, not only read. Only its subpackets whose name contains "Action"
    ''' (case-insensitive) become buttons.
    ''' </summary>
    Public Sub RedrawCallActions(ByVal xActions As dbPacket)

        On Error GoTo DealError

        ' i is the next free slot in calActions; slots from i up to 8 are hidden at the end.
        Dim i As Integer = 1
        Dim xAction As dbPacket
        Dim xTrans As dbPacket
        Dim xApp As dbPacket
        Dim xDefault As Boolean = True

        ' Reload the call actions
        If AnswerButton IsNot Nothing Then AnswerButton.Tag = ""
        ' The tags are cleared first because each dedicated button is enabled later only if an
        ' action in this pass gave it a tag again.
        If HangupButton IsNot Nothing Then HangupButton.Tag = ""
        If HoldButton IsNot Nothing Then HoldButton.Tag = ""

        If m_CurrContact IsNot Nothing Then
            ' Each transaction under Data contributes its Actions. An action without a Picture
            ' takes the transaction's Icon, or "CRM16" when that is empty.
            For Each xTrans In m_CurrContact.SubPacket("Data").SubPackets
                For Each xAction In xTrans.SubPacket("Actions").SubPackets
                    If Len(xAction.Value("Picture")) = 0 Then
                        xAction.Value("Picture") = xTrans.Value("Icon", "CRM16")
                    End If
                    xActions.Append(xAction)
                    xDefault = False
                Next
            Next

            ' xDefault is still True only when no transaction had any action. A "New contact"
            ' action is then offered, unless branding hides or locks the address book or the
            ' contact's class type is CI or CU.
            If xDefault Then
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

        For Each xAction In xActions.SubPackets
            ' A name such as "ShowAction" passes this test.
            If InStr(xAction.Name, "Action", CompareMethod.Text) = 0 Then Continue For

            ' Text, image and tag are set before the policy checks. A skipped action does not
            ' advance i, so the next action overwrites the slot, or the final hide loop hides it.
            With calActions(i)
                .Text = QT(xAction.Value("Text"), False, "", "")
                .Image = GetPicture(xAction.Value("Picture"))
                .Tag = xAction.Value("Action")

                ' Deflect commands need the Pickup policy. Any command not starting with "DEVICE"
                ' needs the Control policy.
                If UCase(Microsoft.VisualBasic.Left(CStr(.Tag), 16)) = "MAKECALL(DEFLECT" Then
                    If Not gSession.HasPolicy("Pickup") Then Continue For
                End If

                If UCase(Microsoft.VisualBasic.Left(CStr(.Tag), 6)) <> "DEVICE" Then
                    If Not gSession.HasPolicy("Control") Then Continue For
                End If

                ' SendDigits takes no slot. It only arms calActionDigits, and since i does not
                ' advance, the slot is reused.
                If UCase(Microsoft.VisualBasic.Left(CStr(.Tag), 11)) = "SENDDIGITS(" Then
                    calActionDigits.Tag = .Tag
                Else
                    ' Answer, Hangup, Hold and Unhold keep their slot and are also copied to the
                    ' dedicated buttons. Hold and Unhold share HoldButton, so the later one wins.
                    If UCase(Microsoft.VisualBasic.Left(.Tag, 7)) = "ANSWER(" Then
                        If AnswerButton IsNot Nothing Then AnswerButton.Tag = .Tag
                    End If

                    If UCase(Microsoft.VisualBasic.Left(.Tag, 7)) = "HANGUP(" Then
                        calActionsHangup.Tag = .Tag
                        If HangupButton IsNot Nothing Then HangupButton.Tag = .Tag
                    End If

                    If UCase(Microsoft.VisualBasic.Left(.Tag, 5)) = "HOLD(" Then
                        If HoldButton IsNot Nothing Then HoldButton.Tag = .Tag
                    ElseIf UCase(Microsoft.VisualBasic.Left(.Tag, 7)) = "UNHOLD(" Then
                        If HoldButton IsNot Nothing Then HoldButton.Tag = .Tag
                    End If

                    .Visible = True

                    i += 1

                    ' This stops once the counter passes the array's upper bound, so i can end one
                    ' past it.
                    If i > UBound(calActions) Then Exit For
                End If
            End With
        Next

        ' Applications with Id "BUTTON" fill the remaining slots. Their "Custom(name)" tag is
        ' later resolved back through the same settings path in ConnectionCommand.
        If xActions.Valid And i <= UBound(calActions) Then
            For Each xApp In xCombinedSettings.SubPacket("User\Events\Applications").SubPackets
                Select Case UCase(xApp.Value("Id"))
                    Case "BUTTON"
                        With calActions(i)
                            .Text = xApp.Value("Text")
                            .Image = GetPicture("CustomEvent16")
                            .Tag = "Custom(" & xApp.Name & ")"
                            .Visible = True

                            i += 1

                            If i > UBound(calActions) Then Exit For
                        End With
                End Select
            Next
        End If

        ' A dedicated button is enabled only when some action in this pass gave it a tag.
        If AnswerButton IsNot Nothing Then AnswerButton.Enabled = Len(AnswerButton.Tag) > 0
        If HangupButton IsNot Nothing Then HangupButton.Enabled = Len(HangupButton.Tag) > 0
        If HoldButton IsNot Nothing Then HoldButton.Enabled = Len(HoldButton.Tag) > 0

        Application.DoEvents()

        ' When no slot was filled and the user has Control, Make call and Pickup are offered
        ' instead. Pickup is shown only when the "Pickup" capability (default "1") is true, and i
        ' = 3 keeps both slots out of the hide loop.
        If i = 1 And gSession.HasPolicy("Control") Then
            With calActions(1)
                .Text = QT("Make call", False, "", "")
                .Image = GetPicture("MakeCall16")
                .Tag = "MakeCall"
                .Visible = True
            End With

            With calActions(2)
                .Text = QT("Pickup", False, "", "")
                .Image = GetPicture("Pickup16")
                .Tag = "Pickup"
                .Visible = IsTrue(m_Caps("Pickup", "1"))
            End With

            i = 3
        End If

        Dim k As Integer
        ' For example, three filled slots leave i = 4, so slots 4 to 8 are hidden.
        For k = i To 8
            calActions(k).Visible = False
        Next

        calActionsPanel.Visible = True
        calDigitsPanel.Visible = False

        m_Page = "ACTIONS"

        ' The digits button needs both a SendDigits action from this pass and the Dtmf capability.
        calActionDigits.Visible = Len(calActionDigits.Tag) > 0 And IsTrue(m_Caps("Dtmf", "1"))

        ' The device is reached late-bound. Left and right buttons appear only when it has more
        ' than one connection.
        If CObj(m_Device).ConnectionsCount > 1 Then
            btnCallRight.Visible = True
            btnCallLeft.Visible = True
            btnCallRight.BringToFront()
            btnCallLeft.BringToFront()
        Else
            btnCallRight.Visible = False
            btnCallLeft.Visible = False
        End If

        Return
' Errors are reported with a location, and Resume Next carries on with the following statement, so
' one failure does not stop the redraw.
DealError:
        DealError(Err.Description & "  @  basInterface.RedrawCallActions")
        Resume Next
    End Sub

    ''' <summary>
    ''' Connection events are handled under the mrEvent lock. Dialing, ringback, dialback and
    ''' connected states make the packet's connection current; any other state sets it only when
    ''' none is set yet. Every such event redraws the page.
    ''' </summary>
    Private Sub m_Device_DeviceEvent(ByVal Packet As UCClient.dbPacket) Handles m_Device.DeviceEvent
        Dim ConnState As String
        On Error GoTo DealError
        SyncLock mrEvent
            Select Case UCase(Packet.Value("Event"))
                Case "CONNECTIONUPDATE", "CONNECTIONREMOVE", "CONNECTIONCOMPLETE"
                    ConnState = Packet.Value("State")

                    Select Case ConnState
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
DealError:
        DealError(Err.Description & "  @  CallPage.m_Device_DeviceEvent")
        Resume Next
    End Sub

    ''' <summary>
    ''' Quarter picks the phase of a cycle. Ringing shows the state picture at 0 and the unknown
    ''' picture at 2, leaving 1 and 3 unchanged; held alternates on every quarter, so it flashes
    ''' twice as often.
    ''' </summary>
    Public Sub RingTimer_Tick(ByVal Quarter As Integer)
        On Error GoTo DealError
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
DealError:
        Common.DealError(Err.Description & "  @  CallPage.RingTimer_Tick")
        Resume Next
    End Sub

    ''' <summary>
    ''' All eight slot buttons share this handler and pass their Tag command string.
    ''' </summary>
    Private Sub calAction_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles calAction8.Click, calAction7.Click, calAction6.Click, calAction5.Click, calAction4.Click, calAction3.Click, calAction2.Click, calAction1.Click
        On Error GoTo DealError
        ConnectionCommand(sender.tag)

        Exit Sub
DealError:
        Common.DealError(Err.Description & "  @  CallPage.calAction_Click")
        Resume Next
    End Sub

    ''' <summary>
    ''' An empty command or a missing device does nothing.
    ''' </summary>
    Public Sub ConnectionCommand(ByVal sCommand As String)
        On Error GoTo DealError
        Dim sCmd, ConnectionId, HeldConnectionId As String, sParam As String = ""
        Dim objDevice

        If Len(sCommand) = 0 Then Exit Sub
        If m_Device Is Nothing Then Exit Sub

        sCmd = sCommand

        ConnectionId = GetParam(sCommand, "ConnectionId")
        ' Only the text before the first comma is kept as the connection id.
        ConnectionId = Microsoft.VisualBasic.Left(ConnectionId, InStr(ConnectionId & ",", ",") - 1)

        ' The MakeCall variants become bare verbs with no "(", so sParam comes out empty and they
        ' open the dial panel. For example, "Transfer" gives InStr("Transfer(", "(") = 9, and Mid
        ' from 10 gives "". Conference is routed as Consult.
        If UCase(Microsoft.VisualBasic.Left(sCmd, 16)) = "MAKECALL(CONSULT" Then sCmd = "Consult"
        If UCase(Microsoft.VisualBasic.Left(sCmd, 19)) = "MAKECALL(CONFERENCE" Then sCmd = "Consult"
        If UCase(Microsoft.VisualBasic.Left(sCmd, 17)) = "MAKECALL(TRANSFER" Then sCmd = "Transfer"
        If UCase(Microsoft.VisualBasic.Left(sCmd, 16)) = "MAKECALL(DEFLECT" Then sCmd = "Deflect"

        ' The parameter is everything after the first "(" up to the first comma, so a closing ")"
        ' remains when there is no comma. "Custom(Foo)" gives "Foo)", which the Custom case
        ' strips.
        sParam = Mid(sCmd, InStr(sCmd & "(", "(") + 1)
        sParam = Microsoft.VisualBasic.Left(sParam, InStr(sParam & ",", ",") - 1)

        sCmd = Microsoft.VisualBasic.Left(sCmd, InStr(sCmd & "(", "(") - 1)

        HeldConnectionId = GetParam(sCommand, "HeldConnectionId")

        Select Case UCase(sCmd)
            Case "CUSTOM"
                Dim xCustom As dbPacket
                xCustom = xCombinedSettings.SubPacket("User\Events\Applications\" & Replace(sParam, ")", ""))
                If xCustom Is Nothing Then Exit Sub
                If Not xCustom.Valid Then Exit Sub

                DoAppAction(xCustom.Value("Text"), xCustom, CType(m_Device, UCClient.Device).GetConnection(ConnectionId))

            Case "DEVICEACTION"
                ' The device named by DeviceId is used, falling back to gDevice when none is
                ' found.
                objDevice = AccountManagementGlobal.GetDevice(GetParam(sCommand, "DeviceId"))
                If objDevice Is Nothing Then objDevice = gDevice
                objDevice.DoAction(GetParam(sCommand, "Action"), GetParam(sCommand, "ContactId"), m_CurrContact)
            Case "MULTIACTION"
                gTrayMenu.RaiseAction(sCommand, New dbPacket)
            Case "MAKECALL"
                ' Make call, Consult, Deflect, Transfer and Pickup open the dial panel when no
                ' number is given; otherwise they call the device directly.
                If Len(sParam) = 0 Then
                    ShowDial("Make call", "")
                Else
                    m_Device.MakeCall(sParam, "")
                End If

            Case "FEATURE"
                m_Device.Feature("MakeCall", sParam)

            Case "CONSULT"
                If Len(sParam) = 0 Then
                    ShowDial("Consult", ConnectionId)
                Else
                    m_Device.SetupTransfer(ConnectionId, sParam)
                End If
            Case "DEFLECT"
                If Len(sParam) = 0 Then
                    ShowDial("Deflect", ConnectionId)
                Else
                    m_Device.Deflect(ConnectionId, sParam)
                End If
            Case "TRANSFER"
                If Len(sParam) = 0 Then
                    ShowDial("Transfer", ConnectionId)
                Else
                    m_Device.TransferBlind(ConnectionId, sParam)
                End If
            Case "PICKUP"
                If Len(sParam) = 0 Then
                    ShowDial("Pickup", "")
                Else
                    m_Device.Pickup(sParam)
                End If

            Case "ANSWER"
                m_Device.Answer(ConnectionId)
            Case "HANGUP"
                m_Device.Hangup(ConnectionId)
            Case "HOLD"
                m_Device.Hold(ConnectionId)
            Case "UNHOLD"
                m_Device.Unhold(ConnectionId)

            Case "COMPLETE"
                ' Complete, Cancel and Conference act on both the held and the active connection.
                m_Device.TransferComplete(HeldConnectionId, ConnectionId)
            Case "CANCEL"
                m_Device.TransferCancel(HeldConnectionId, ConnectionId)
            Case "CONFERENCE"
                m_Device.ConferenceComplete(HeldConnectionId, ConnectionId)

            Case "CONFIRM"
                ' The dial panel's Tag is a command template. The typed number, with commas
                ' removed, replaces "$Tel$", and the command re-enters this method before the
                ' field is cleared.
                pnlDial.Visible = False
                ConnectionCommand(Replace(pnlDial.Tag, "$Tel$", Replace(makTel.Text, ",", "")))
                makTel.Text = ""
            Case "BACK"
                pnlDial.Visible = False
                Redraw()
            Case "CONTACT"
            Case "SENDDIGITS"
                ' Sending digits reuses the digits button's click handler.
                Call calActionDigits_Click(calActionDigits, Nothing)
        End Select

        Exit Sub
DealError:
        Common.DealError(Err.Description & "  @  CallPage.ConnectionCommand")
        Resume Next
    End Sub

    ''' <summary>
    ''' Nothing happens without a contact Id.
    ''' </summary>
    Public Sub RenderContact_Deprecated()
        On Error GoTo DealError

        Dim Tel As String

        If m_CurrContact Is Nothing OrElse Len(m_CurrContact.Id) = 0 Then Exit Sub

        ' A contact with an Id but no fields is reloaded from the session.
        If m_CurrContact Is Nothing OrElse m_CurrContact.Count = 0 Then m_CurrContact = gSession.dbGetEntity("CONTACT", m_CurrContact.Id)

        m_AcceptHotKeys = False

        Tel = m_CurrContact.Value("Tel")

        ' Contacts of class CE or CI are shown; any other class offers the create panel for the
        ' unknown number.
        If m_CurrContact.Value("ClassType") = "CE" Then

            ShowContact_Deprecated(m_CurrContact, ParentForm)

        ElseIf m_CurrContact.Value("ClassType") = "CI" Then
            ShowContact_Deprecated(m_CurrContact, ParentForm)

        Else
            conLblCreate.Text = QT("The number '<1>' was not found. What would you like to do:", False, Tel, "")
            conPnlCreate.Visible = True
            conPnlCreate2.Visible = False

            ' The contact is kept on conSearch for the create path, and Enter triggers
            ' conBtnCreate.
            conSearch.Tag = m_CurrContact
            ParentForm.AcceptButton = conBtnCreate

            pnlCreate.Visible = True
            pnlCreate.BringToFront()

        End If

        Exit Sub
DealError:
        DealError(Err.Description & " @ modInterface.RenderContact")
        Resume Next
    End Sub

End Class
