' Shows an agent's telephony panel for one device: the current call's parties, direction, notes
' and action buttons, a dial panel, and a grid of queue rows that is shown or hidden by resizing
' the control. Device events and the arrow buttons choose a connection id. Redraw resolves that id
' to a connection packet, ShowConn fills the labels, and RedrawCallActions turns the connection's
' action strings into button Tags. A button click passes its Tag to ConnectionCommand, which
' parses it and calls the matching device method, or opens the dial panel, whose Confirm re-enters
' ConnectionCommand with the typed number. Initialize must run before Redraw or the handlers,
' since only it sets m_Device.
Imports UCClient
Imports UCClient.Interfaces
Imports UCClientUI.Common

Public Class ACD

    Public Event DoAction(ByVal sAction As String, ByVal xValues As dbPacket)
    ''' <summary>
    ''' Raised with the new toggle state each time btnQueues shows or hides the grid, after the
    ''' control's height has already changed.
    ''' </summary>
    Public Event QueuesShown(ByVal bShown As Boolean)

    ''' <summary>
    ''' Declared WithEvents, so the device's DeviceEvent and PendingEvent drive redraws; it is
    ''' assigned only in Initialize.
    ''' </summary>
    Private WithEvents m_Device As IDeviceTelephony = Nothing  ' The device whose calls we are showing

    Dim m_CurrState As String = ""  ' The current state of the UI
    ''' <summary>
    ''' Set by device events, the arrow buttons and ShowConn(String). Redraw falls back to
    ''' m_ActiveConnId and then to a search by state when this is empty or does not resolve to a
    ''' valid connection.
    ''' </summary>
    Dim m_CurrConnId As String = ""  ' Id of the connection whose details we are showing
    Dim m_CurrConn As dbPacket = Nothing
    ''' <summary>
    ''' Main party packet of the shown call. RedrawCallActions reads its Data actions and
    ''' DEVICEACTION passes it to the device; ShowNone clears it.
    ''' </summary>
    Dim m_CurrContact As dbPacket = Nothing  ' Set on call events
    Dim m_ActiveConnId As String = ""  ' Id of the last active connection
    ''' <summary>
    ''' Set True by ShowConn and ShowNone; KeyPressed ignores every key while it is False.
    ''' </summary>
    Dim m_AcceptHotKeys As Boolean = False  ' Are we accepting hotkey events?
    ''' <summary>
    ''' Set to "ACTIONS" by RedrawCallActions and to "DIAL" by ShowDial; KeyPressed sends DTMF only
    ''' when it is "DIGITS".
    ''' </summary>
    Dim m_Page As String = ""  ' For digits

    ''' <summary>
    ''' Holds the device's Capabilities packet, or an empty packet when the device returns none.
    ''' </summary>
    Dim m_Caps As Object = New dbPacket

    Public Sub New()
        InitializeComponent()
        ' Applies the UI translation to the designer texts as soon as the controls exist.
        UCClientUi.Translate(Me)

    End Sub

    Public Sub Initialize(ByVal _Device As IDeviceTelephony)
        ' Like most members, errors are reported through DealError and execution resumes at the
        ' statement after the failing one.
        On Error GoTo DoError

        ' Queue groups come from the passed device; each sub-packet's Name becomes a grid row with
        ' fixed status figures.
        Dim xGroups As dbPacket = _Device.GetProperty("AcdGroups")

        grdQueues.Rows.Clear()

        If Not xGroups Is Nothing Then
            For Each xGroup As dbPacket In xGroups.SubPackets
                grdQueues.Rows.Add(Resources.resBlank, True, xGroup.Value("Name", Nothing), "Available", "6", "2", "0", "8")
            Next
        End If

        grdQueues.Rows.Add(Resources.resBlank, True, "Sales-North", "Available", "8", "0", "4", "45")
        grdQueues.Rows.Add(Resources.resBlank, True, "Sales-Midlands", "Available", "8", "0", "4", "45")
        grdQueues.Rows.Add(Resources.resBlank, True, "Sales-South", "Available", "8", "0", "4", "45")
        grdQueues.Rows.Add(Resources.resBlank, True, "Sales-International", "Available", "8", "0", "4", "45")

        ' Both panels are trimmed to end where btnDial starts, so they do not cover the button
        ' column.
        pnlCall.Width = btnDial.Left
        pnlDial.Width = btnDial.Left

        ' Calls and events use UCClientUi.Device, not the argument. Assigning the WithEvents field
        ' here hooks that device's events.
        m_Device = UCClientUi.Device
        m_Caps = m_Device.GetProperty("Capabilities")
        If m_Caps Is Nothing Then m_Caps = New dbPacket

        ' The translated default entry is item 0, which cmbOutgoing_DrawItem draws when nothing is
        ' selected.
        cmbOutgoing.Items.Add(UCClientUi.QT("(Default)", False, "", ""))

        ' Needs m_Device set above, because Redraw queries its connections.
        Redraw()

        Exit Sub
DoError:
        DealError(Err.Description & "  @  ACD.Initialize")
        Resume Next
    End Sub

    Private Sub btnState_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAgentState.Click, btnAssistance.Click, btnQueues.Click
        On Error GoTo DoError

        ' Static, so the shown or hidden state survives between clicks; it starts False, so the
        ' first click shows the grid.
        Static bQueuesShown As Boolean
        Dim i, nHeight As Integer

        ' Matches on the late-bound sender name. VB Case clauses do not fall through, so the empty
        ' wrapup, break and unavailable cases do nothing and only btnLogout logs out.
        Select Case sender.name

            Case "btnAvailable"
                m_Device.AgentLogin("", "", "")

            Case "btnWrapup"
            Case "btnBreak"
            Case "btnUnavailable"
            Case "btnLogout"
                m_Device.AgentLogout("", "")

            Case "btnAssistance"
                m_Device.Feature("AcdAssistance", "")

            Case "btnQueues"
                bQueuesShown = Not bQueuesShown

                If bQueuesShown Then
                    ' Height needed to show every row is the grid's top, plus its header, plus
                    ' each row's height. For example, top 40, header 20 and four 22-pixel rows
                    ' give 148.
                    nHeight = grdQueues.Top + grdQueues.ColumnHeadersHeight
                    Me.Height = nHeight
                    For i = 1 To grdQueues.RowCount
                        nHeight = nHeight + grdQueues.Rows(i - 1).Height
                    Next i
                    Me.Height = nHeight
                Else
                    ' Cutting the height at the grid's top hides the whole grid.
                    Me.Height = grdQueues.Top
                End If
                RaiseEvent QueuesShown(bQueuesShown)

        End Select
        Exit Sub
DoError:
        DealError(Err.Description & " @ ACD.btnState_Click")
        Resume Next
    End Sub


    ''' <summary>
    ''' Chooses the connection to display, or shows the empty state. It tries the current id first,
    ''' then m_ActiveConnId, then the first connection that is ringing, dialback, connected or held,
    ''' in that order, and finally a connection in any state.
    ''' </summary>
    Public Sub Redraw()
        On Error GoTo DoError

        If Len(m_CurrConnId) = 0 Then m_CurrConnId = m_ActiveConnId
        If Len(m_CurrConnId) > 0 Then
            ' GetConnection exists only on the concrete UCClient.Device, so m_Device must be that
            ' type or the cast error goes to DealError.
            m_CurrConn = CType(m_Device, UCClient.Device).GetConnection(m_CurrConnId)
            If Not m_CurrConn Is Nothing AndAlso m_CurrConn.Valid Then
                ShowConn(m_CurrConn.Clone(""))
                ' Exits after showing, so the state search and ShowNone below are skipped.
                Exit Sub
            End If
        End If

        ' Reached when the id is empty or stale. A ringing call is preferred over a connected one.
        m_CurrConnId = m_Device.GetConnectionId("RINGING")
        If Len(m_CurrConnId) = 0 Then m_CurrConnId = m_Device.GetConnectionId("DIALBACK")
        If Len(m_CurrConnId) = 0 Then m_CurrConnId = m_Device.GetConnectionId("CONNECTED")
        If Len(m_CurrConnId) = 0 Then m_CurrConnId = m_Device.GetConnectionId("HELD")
        If Len(m_CurrConnId) = 0 Then m_CurrConnId = m_Device.GetConnectionId("*")

        If Len(m_CurrConnId) > 0 Then
            m_CurrConn = CType(m_Device, UCClient.Device).GetConnection(m_CurrConnId)
            If Not m_CurrConn Is Nothing AndAlso m_CurrConn.Valid Then
                ShowConn(m_CurrConn.Clone(""))
                Exit Sub
            End If
        End If

        ' No connection was found in any state.
        ShowNone()

        Exit Sub
DoError:
        DealError(Err.Description & "  @  ACD.Redraw")
        Resume Next
    End Sub

    ''' <summary>
    ''' Makes this id current and redraws; if it is not valid, Redraw falls back to other
    ''' connections.
    ''' </summary>
    Public Sub ShowConn(ByVal sId As String)
        On Error GoTo DoError


        m_CurrConnId = sId
        Redraw()

        Exit Sub
DoError:
        DealError(Err.Description & "  @  ACD.ShowConn")
        Resume Next
    End Sub

    ''' <summary>
    ''' Lets ShowConn call itself again on the UI thread.
    ''' </summary>
    Delegate Sub Delegate_ShowConn(ByVal xConn As dbPacket)

    Public Sub ShowConn(ByVal xConn As dbPacket)
        On Error GoTo DoError

        Dim sTel, sName, sNotes, sProcessNotes As String
        Dim xParty1, xParty2, xSubPacket As dbPacket
        Dim nDigitsIn, nDigitsOut As Integer

        ' Device events can arrive off the UI thread. Invoke waits while the UI thread runs this
        ' same method with the packet.
        If Me.InvokeRequired Then
            Me.Invoke(New Delegate_ShowConn(AddressOf ShowConn), xConn)
            Exit Sub
        End If

        Dim xContact As New dbPacket
        Dim sDirection As String = ""

        If xConn Is Nothing Then
            ShowNone()
            Exit Sub
        End If

        m_AcceptHotKeys = True

        ' The -PopDDI command-line switch makes the called party the main party, whatever the
        ' call's direction.
        If InStr(Command(), "-PopDDI", CompareMethod.Text) > 0 Then
            xParty1 = xConn.SubPacket("Call\CalledContact", False)
            xParty2 = xConn.SubPacket("Call\CallerContact", False)
            sDirection = "CalledContact"
        ElseIf xConn.Value("Direction", Nothing) = "I" Then
            xParty1 = xConn.SubPacket("Call\CallerContact", False)  ' repeat here for inbound and up
            xParty2 = xConn.SubPacket("Call\CalledContact", False)
            sDirection = "CallerContact"
        ElseIf xConn.Value("Direction", Nothing) = "O" Then
            xParty1 = xConn.SubPacket("Call\CalledContact", False)
            xParty2 = xConn.SubPacket("Call\CallerContact", False)  ' repeat here for outbound and down
            sDirection = "CalledContact"
        Else
            ' No direction is known, so it is guessed from number lengths and written back into
            ' Direction. A caller tel of 10 digits against a called tel of 3 gives inbound; an
            ' empty caller tel also gives inbound; equal lengths give outbound.
            nDigitsIn = Len(xConn.Value("Call\CallerContact\Tel", Nothing))
            nDigitsOut = Len(xConn.Value("Call\CalledContact\Tel", Nothing))
            If nDigitsIn = 0 Or nDigitsIn > nDigitsOut Then
                xConn.Value("Direction", Nothing) = "I"
                xParty1 = xConn.SubPacket("Call\CallerContact", False)  ' repeat here for inbound and up
                xParty2 = xConn.SubPacket("Call\CalledContact", False)
                sDirection = "CallerContact"
            Else
                xConn.Value("Direction", Nothing) = "O"
                xParty1 = xConn.SubPacket("Call\CalledContact", False)
                xParty2 = xConn.SubPacket("Call\CallerContact", False)  ' repeat here for outbound and down
                sDirection = "CalledContact"

            End If

        End If

        ' Internal calls get the internal icon whatever their direction; external calls use the
        ' Direction, which may have been guessed above.
        If Not IsTrue(xConn.Value("Call\External", Nothing)) Then
            calDirection.Image = My.Resources.DirectionInt
        ElseIf xConn.Value("Direction", Nothing) = "O" Then
            calDirection.Image = My.Resources.DirectionOut
        Else
            calDirection.Image = My.Resources.DirectionIn
        End If
        calContact.Tag = Nothing

        ' The recording icon needs both a recording file name on the call and the user's Recording
        ' UI setting.
        If Len(xConn.Value("Call\Filename", Nothing)) > 0 AndAlso IsTrue(xCombinedSettings.Value("User\Recording\UI", Nothing)) Then
            calRecordPic.Visible = True
        Else
            calRecordPic.Visible = False
        End If

        ' Falls back through nested defaults: DisplayTel, else Tel, else empty. The name is
        ' DisplayName, else Name, else the translated "Unknown".
        sTel = xParty1.Value("DisplayTel", xParty1.Value("DisplayTel", xParty1.Value("Tel", "")))
        sName = xParty1.Value("DisplayName", xParty1.Value("Name", UCClientUi.QT("Unknown", False, "", "")))

        ' With the ShowTrunk branding flag set, a non-empty trunk is appended, e.g. "0123 [T2]".
        If IsTrue(libBranding.GetBrandingInteger("ShowTrunk", 0)) AndAlso Len(xConn.Value("Call\Trunk", Nothing)) <> 0 Then
            sTel &= " [" & xConn.Value("Call\Trunk", Nothing) & "]"
        End If

        calContact.Text = sTel & "  " & sName
        ' The Tag keeps the main party's packet alongside its displayed text.
        calContact.Tag = xParty1
        calLocal.Text = Trim(xParty2.Value("DisplayTel", xParty2.Value("Tel", Nothing)) & "  " & xParty2.Value("DisplayName", xParty2.Value("Name", UCClientUi.QT("Unknown", False, "", ""))))

        ' Uses the party's own Notes first; otherwise the first non-empty Notes among its Data
        ' sub-packets.
        sNotes = xParty1.Value("Notes", Nothing)
        For Each xSubPacket In xParty1.SubPacket("Data", False).SubPackets
            If Len(sNotes) = 0 Then sNotes = xSubPacket.Value("Notes", Nothing)
        Next
        calNotes.Text = IIf(Len(sNotes) > 0, UCClientUi.QT("Notes:", False, "", "") & " " & sNotes, "")

        pnlDial.Visible = False
        pnlCall.Visible = True
        ' Must be set before RedrawCallActions, which reads the contact's data actions from it.
        m_CurrContact = xParty1

        ' Actions come from the connection's Actions sub-packet; RedrawCallActions appends the
        ' contact's actions to it.
        RedrawCallActions(xConn.SubPacket("Actions", True))

        Exit Sub
DoError:
        DealError(Err.Description & "  @  ACD.ShowConn2")
        Resume Next
    End Sub
    Delegate Sub Delegate_ShowNone()

    ''' <summary>
    ''' Resets the panel to the no-call state and redraws the buttons from an empty action list. Off
    ''' the UI thread it queues itself with BeginInvoke and returns without waiting, unlike
    ''' ShowConn.
    ''' </summary>
    Public Sub ShowNone()
        On Error GoTo DoError

        If Me.InvokeRequired Then
            Me.BeginInvoke(New Delegate_ShowNone(AddressOf ShowNone))
            Exit Sub
        End If

        m_AcceptHotKeys = True
        calContact.Text = UCClientUi.QT("(No call)", False, "", "")
        calRecordPic.Visible = False
        calLocal.Text = ""
        calDirection.Image = Nothing
        calNotes.Text = ""
        ' Clearing the contact before RedrawCallActions means no contact actions and no New
        ' contact action are added.
        m_CurrConn = Nothing
        m_CurrContact = Nothing

        pnlDial.Visible = False
        pnlCall.Visible = True
        m_Page = ""

        RedrawCallActions(New dbPacket)

        Exit Sub
DoError:
        DealError(Err.Description & "  @  basInterface.ShowNone")
        Resume Next
    End Sub
    ''' <summary>
    ''' Maps action strings onto the fixed buttons' Tags, texts and images; a button is enabled only
    ''' when its Tag ends up non-empty. Actions from m_CurrContact's Data packets are appended to
    ''' xActions first, so the passed packet is changed.
    ''' </summary>
    Public Sub RedrawCallActions(ByVal xActions As dbPacket)
        On Error GoTo DoError

        Dim xDataPacket, xActionPacket As dbPacket
        Dim i As Integer = 1
        Dim bFirst As Boolean = True ' Is this the first control to be placed in call actions?
        If Not m_CurrContact Is Nothing Then
            For Each xDataPacket In m_CurrContact.SubPacket("Data", False).SubPackets
                For Each xActionPacket In xDataPacket.SubPacket("Actions", False).SubPackets
                    ' An action without a picture takes its data source's Icon, or CRM16 when
                    ' there is none.
                    If Len(xActionPacket.Value("Picture", Nothing)) = 0 Then xActionPacket.Value("Picture", Nothing) = xDataPacket.Value("Icon", "CRM16")
                    xActions.Append(xActionPacket)
                    bFirst = False
                Next
            Next

            ' When the contact has no actions at all, a New contact action is offered. It is
            ' skipped when branding hides or locks the address book, or when the contact class is
            ' CI or CU.
            If bFirst Then
                If libBranding.GetBrandingInteger("HideInternalAb", 0) = 0 And libBranding.GetBrandingInteger("ReadOnlyAb", 0) = 0 Then
                    Select Case UCase(m_CurrContact.Value("ClassType", Nothing))
                        Case "CI", "CU"
                            ' Don't let them create internal contacts
                        Case Else
                            xActionPacket = New dbPacket("ShowAction", "Text=New contact,Picture=ContactNew16")
                            xActionPacket.Value("Action", Nothing) = "DeviceAction(Action=CreateContact)"
                            xActions.Append(xActionPacket)
                    End Select
                End If
            End If
        End If

        ' Resets every Tag, text and image, so a button with no matching action ends up disabled
        ' with its default look.
        btnDial.Tag = ""
        btnDial2.Tag = ""
        btnAnswer.Tag = ""
        btnHangup.Tag = ""
        btnHold.Tag = ""

        btnDial.Text = UCClientUi.QT("Make call", False, "", "")
        btnDial.Image = My.Resources.Dial32
        btnDial2.Text = UCClientUi.QT("Transfer", False, "", "")
        btnDial2.Image = My.Resources.Transfer32
        btnHold.Text = UCClientUi.QT("Hold", False, "", "")
        btnHold.Image = My.Resources.Hold32

        For Each xActionPacket In xActions.SubPackets

            ' Only sub-packets whose name contains "Action", in any case, are examined.
            If InStr(xActionPacket.Name, "Action", CompareMethod.Text) <> 0 Then
                Dim sAction As String = xActionPacket.Value("Action", Nothing)
                ' The key is the action text up to its first comma, upper-cased.
                ' "Answer(,ConnectionId=5)" gives "ANSWER(", and
                ' "MakeCall(Consult,ConnectionId=5)" gives "MAKECALL(CONSULT". The full text is
                ' stored in the Tag for ConnectionCommand.
                Select Case UCase(Microsoft.VisualBasic.Left(sAction, InStr(sAction & ",", ",") - 1))
                    Case "ANSWER("
                        btnAnswer.Tag = sAction
                    Case "HANGUP("
                        btnHangup.Tag = sAction
                    Case "HOLD("
                        btnHold.Tag = sAction
                    ' Unhold reuses btnHold and switches its text and image.
                    Case "UNHOLD("
                        btnHold.Tag = sAction
                        btnHold.Text = UCClientUi.QT("Unhold", False, "", "")
                        btnHold.Image = My.Resources.Unhold32
                    Case "MAKECALL("
                        btnDial.Tag = sAction
                    Case "MAKECALL(CONSULT"
                        btnDial.Tag = sAction
                        btnDial.Text = UCClientUi.QT("Consult", False, "", "")
                        btnDial.Image = My.Resources.Consult32
                    Case "MAKECALL(TRANSFER"
                        btnDial2.Tag = sAction
                    Case "MAKECALL(DEFLECT"
                        btnDial2.Tag = sAction
                        btnDial2.Text = UCClientUi.QT("Deflect", False, "", "")
                        btnDial2.Image = My.Resources.Deflect32
                    Case "SENDDIGITS(", "VIDEO("
                    Case Else
                        sAction = sAction
                End Select
                i = i + 1
            End If

        Next

        If xActions.Valid Then
            For Each xDataPacket In xCombinedSettings.SubPacket("User\Events\Applications", False).SubPackets
                If UCase(xDataPacket.Value("Id", Nothing)) <> "BUTTON" Then Continue For
                i = i + 1
            Next
        End If

        ' With no active connection, empty dial buttons fall back to plain MakeCall and Pickup.
        ' ConnectionCommand turns these into opening the dial panel.
        If Len(btnDial.Tag) = 0 AndAlso Len(m_ActiveConnId) = 0 Then btnDial.Tag = "MakeCall"
        If Len(btnDial2.Tag) = 0 AndAlso Len(m_ActiveConnId) = 0 Then btnDial2.Tag = "Pickup"

        btnDial.Enabled = Len(btnDial.Tag) > 0
        btnDial2.Enabled = Len(btnDial2.Tag) > 0
        btnAnswer.Enabled = Len(btnAnswer.Tag) > 0
        btnAnswer.Enabled = Len(btnAnswer.Tag) > 0
        btnHangup.Enabled = Len(btnHangup.Tag) > 0
        btnHold.Enabled = Len(btnHold.Tag) > 0

        m_Page = "ACTIONS"

        ' The arrows for cycling between calls appear only when the device holds more than one
        ' connection.
        If CType(m_Device, UCClient.Device).ConnectionsCount > 1 Then
            btnCallRight.Visible = True
            btnCallLeft.Visible = True
            btnCallRight.BringToFront()
            btnCallLeft.BringToFront()
        Else
            btnCallRight.Visible = False
            btnCallLeft.Visible = False
        End If

        Exit Sub
DoError:
        DealError(Err.Description & "  @  basInterface.RedrawCallActions")
        Resume Next
    End Sub

    ''' <summary>
    ''' Lock object that serialises the handling of device events.
    ''' </summary>
    Dim mrEvent As New Object
    ''' <summary>
    ''' Handles connection update, remove and complete events by choosing which connection to show
    ''' and then redrawing; other events are ignored.
    ''' </summary>
    Private Sub m_Device_DeviceEvent(ByVal Packet As dbPacket) Handles m_Device.DeviceEvent
        On Error GoTo DoError
        SyncLock mrEvent
            Dim sState As String

            Select Case UCase(Packet.Value("Event", Nothing))
                Case "CONNECTIONUPDATE", "CONNECTIONREMOVE", "CONNECTIONCOMPLETE"


                    ' A dialing, ringback, dialback or connected connection takes over the
                    ' display. Any other state only fills an empty current id.
                    sState = Packet.Value("State", Nothing)
                    Select Case sState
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
DoError:
        DealError(Err.Description & "  @  ACD.m_Device_DeviceEvent")
        Resume Next
    End Sub


    ''' <summary>
    ''' Each call button sends its Tag as set by RedrawCallActions; an empty Tag makes
    ''' ConnectionCommand return at once.
    ''' </summary>
    Private Sub calAction_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAnswer.Click, btnHold.Click, btnDial.Click, btnDial2.Click, btnHangup.Click
        On Error GoTo DoError

        ConnectionCommand(sender.tag)

        Exit Sub
DoError:
        DealError(Err.Description & "  @  ACD.calAction_Click")
        Resume Next
    End Sub
    ''' <summary>
    ''' Parses an action of the form Verb(FirstArg,Name=Value...) and calls the device. MakeCall
    ''' subtypes are renamed first, and the first argument becomes sCall. For dial-type verbs, an
    ''' empty sCall opens the dial panel instead of placing a call.
    ''' </summary>
    Sub ConnectionCommand(ByVal sCommand As String)
        On Error GoTo DoError

        Dim sAction, sConnId, sHeldConnId As String
        Dim sCall As String = ""
        If Len(sCommand) = 0 Then Exit Sub
        If m_Device Is Nothing Then Exit Sub

        sAction = sCommand

        ' The connection id is cut at its first comma, so only the id itself remains.
        sConnId = UCClientUi.GetParam(sCommand, "ConnectionId")
        sConnId = Microsoft.VisualBasic.Left(sConnId, InStr(sConnId & ",", ",") - 1)

        ' A prefix match renames the verb and drops the subtype and its arguments.
        ' "MakeCall(Consult,ConnectionId=7)" becomes "Consult", so sCall is empty and the dial
        ' panel opens for that connection; Conference is treated as Consult.
        If UCase(Microsoft.VisualBasic.Left(sAction, 16)) = "MAKECALL(CONSULT" Then sAction = "Consult"
        If UCase(Microsoft.VisualBasic.Left(sAction, 19)) = "MAKECALL(CONFERENCE" Then sAction = "Consult"
        If UCase(Microsoft.VisualBasic.Left(sAction, 17)) = "MAKECALL(TRANSFER" Then sAction = "Transfer"
        If UCase(Microsoft.VisualBasic.Left(sAction, 16)) = "MAKECALL(DEFLECT" Then sAction = "Deflect"

        ' sCall is the text after the first "(" up to the next comma.
        ' "MakeCall(0123,ConnectionId=)" gives "0123"; a verb with no "(" gives an empty sCall.
        sCall = Mid(sAction, InStr(sAction & "(", "(") + 1)
        sCall = Microsoft.VisualBasic.Left(sCall, InStr(sCall & ",", ",") - 1)

        ' The verb is the text before the first "(", or the whole string when there is none.
        sAction = Microsoft.VisualBasic.Left(sAction, InStr(sAction & "(", "(") - 1)

        sHeldConnId = UCClientUi.GetParam(sCommand, "HeldConnectionId")


        Select Case UCase(sAction)
            Case "CUSTOM"
                Dim xAction As dbPacket
                ' A custom action names an application packet under User\Events\Applications;
                ' closing brackets are stripped from that name.
                xAction = xCombinedSettings.SubPacket("User\Events\Applications\" & Replace(sCall, ")", ""), False)
                If xAction Is Nothing OrElse Not xAction.Valid Then Exit Sub
                UCClientUi.DoAppAction(xAction.Value("Text", Nothing), xAction, CType(m_Device, UCClient.Device).GetConnection(sConnId))


            Case "DEVICEACTION"
                Dim obj As Object
                ' Uses the device named by DeviceId, falling back to the global device.
                obj = UCClient.AccountManagementGlobal.GetDevice(UCClientUi.GetParam(sCommand, "DeviceId"))
                If obj Is Nothing Then obj = UCClientUi.gDevice
                obj.DoAction(UCClientUi.GetParam(sCommand, "Action"), UCClientUi.GetParam(sCommand, "ContactId"), m_CurrContact)


            Case "MULTIACTION"

                UCClientUi.gTrayMenu.RaiseAction(sCommand, New dbPacket)

            Case "MAKECALL"

                If Len(sCall) = 0 Then
                    ShowDial("Make call", "")
                Else
                    m_Device.MakeCall(sCall, "")
                End If

            Case "FEATURE"
                m_Device.Feature("MakeCall", sCall)

            Case "CONSULT"
                If Len(sCall) = 0 Then
                    ShowDial("Consult", sConnId)
                Else
                    m_Device.SetupTransfer(sConnId, sCall)
                End If

            Case "DEFLECT"
                If Len(sCall) = 0 Then
                    ShowDial("Deflect", sConnId)
                Else
                    m_Device.Deflect(sConnId, sCall)
                End If

            Case "TRANSFER"
                If Len(sCall) = 0 Then
                    ShowDial("Transfer", sConnId)
                Else
                    m_Device.TransferBlind(sConnId, sCall)
                End If

            Case "PICKUP"
                If Len(sCall) = 0 Then
                    ShowDial("Pickup", "")
                Else
                    m_Device.Pickup(sCall)
                End If
            Case "ANSWER"
                m_Device.Answer(sConnId)

            Case "HANGUP"
                m_Device.Hangup(sConnId)

            Case "HOLD"
                m_Device.Hold(sConnId)

            Case "UNHOLD"
                m_Device.Unhold(sConnId)

            Case "COMPLETE"
                'end transfer
                m_Device.TransferComplete(sHeldConnId, sConnId)

            Case "CANCEL"
                m_Device.TransferCancel(sHeldConnId, sConnId)

            Case "CONFERENCE"
                'end conference
                m_Device.ConferenceComplete(sHeldConnId, sConnId)

            ' The dial panel was confirmed. The template from ShowDial gets the typed number, with
            ' commas removed so they cannot split the argument, and runs again. For example,
            ' Consult with 200 becomes "Consult(200,ConnectionId=7)" and calls SetupTransfer.
            Case "CONFIRM"
                pnlDial.Visible = False
                ConnectionCommand(Replace(pnlDial.Tag, "$Tel$", Replace(makTel.Text, ",", "")))
                makTel.Text = ""

            ' Leaving the dial panel redraws the call view.
            Case "BACK"
                pnlDial.Visible = False
                Redraw()

            Case Else
                sAction = sAction

        End Select


        Exit Sub
DoError:
        DealError(Err.Description & "  @  ACD.ConnectionCommand")
        Resume Next
    End Sub


    ''' <summary>
    ''' Sends the digit named by the last character of the sender's name, with H meaning # and S
    ''' meaning *, and appends it to the connection's DtmfDigits value.
    ''' </summary>
    Private Sub calActionsDigit_Click(ByVal sender As Object, ByVal e As EventArgs)
        On Error GoTo DoError

        Dim sDigit As String
        sDigit = UCase(Microsoft.VisualBasic.Right(sender.name, 1))
        If sDigit = "H" Then sDigit = "#"
        If sDigit = "S" Then sDigit = "*"

        m_Device.SendDTMF(m_CurrConnId, sDigit)

        sDigit = CType(m_Device, UCClient.Device).GetConnectionValue(m_CurrConnId, "DtmfDigits") & sDigit
        CType(m_Device, UCClient.Device).SetConnectionValue(m_CurrConnId, "DtmfDigits", sDigit)

        Exit Sub
DoError:
        DealError(Err.Description & "  @  ACD.calAction_Click")
        Resume Next
    End Sub

    ''' <summary>
    ''' Keyboard shortcuts from the host form. Only digits, *, # and + are acted on, and only while
    ''' hotkeys are on and the session has the Control policy.
    ''' </summary>
    Public Sub KeyPressed(ByVal e As KeyPressEventArgs)
        On Error GoTo DoError

        Dim k As String = e.KeyChar & ""

        If Not m_AcceptHotKeys Then Exit Sub
        If Not UCClientUi.gSession.HasPolicy("Control") Then Exit Sub
        If InStr("01234567890*#+", k) = 0 Then Exit Sub

        ' On the DIGITS page, keys other than + are sent as DTMF and recorded in DtmfDigits.
        If m_Page = "DIGITS" Then
            k = Replace(k, "+", "")

            m_Device.SendDTMF(m_CurrConnId, k)

            k = CType(m_Device, UCClient.Device).GetConnectionValue(m_CurrConnId, "DtmfDigits") & k
            CType(m_Device, UCClient.Device).SetConnectionValue(m_CurrConnId, "DtmfDigits", k)

            e.Handled = True
        ElseIf m_Page = "DIAL" Then
        Else
            ' On pages other than DIAL, a key opens the dial panel seeded with that key: Consult
            ' when a call is current, otherwise Make call. While on DIAL, the text box receives
            ' the key itself.
            If Len(m_CurrConnId) = 0 Then
                ShowDial("Make call", "")
            Else
                ShowDial("Consult", m_CurrConnId)
            End If
            makTel.Text = k
            ' A start beyond the text places the caret after the seeded key.
            makTel.SelectionStart = 999
            makTel.SelectionLength = 0
            makTel.Focus()

            e.Handled = True

        End If


        Exit Sub
DoError:
        DealError(Err.Description & "  @  ACD.KeyPressed")
        Resume Next
    End Sub
    Private Sub makTel_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles makTel.KeyUp
    End Sub
    Private Delegate Sub Delegate_PendingEvent(ByVal Result As dbResult)
    ''' <summary>
    ''' Receives the results of pending device requests on the UI thread; successful and
    ''' still-pending results return at once.
    ''' </summary>
    Private Sub m_Device_PendingEvent(ByVal Result As dbResult) Handles m_Device.PendingEvent

        On Error GoTo DoError

        Dim sError As String

        If Me.InvokeRequired Then
            Me.BeginInvoke(New Delegate_PendingEvent(AddressOf m_Device_PendingEvent), Result)
            Exit Sub
        End If

        If Result.Success Or Result.Pending Then Exit Sub
        sError = Result.ErrorText
        If Len(sError) = 0 Then
        Else
        End If

        Exit Sub
DoError:
        DealError(Err.Description & " @ CallList.m_Device_PendingEvent")
        Resume Next
    End Sub
    Private Sub calActionsHangup_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnHangup.Click
        On Error GoTo DoError

        ' Hangs up the current connection by id, not the connection named in the Tag.
        m_Device.Hangup(m_CurrConnId)

        Exit Sub
DoError:
        DealError(Err.Description & "  @  ACD.calActionsHangup_Click")

        Resume Next
    End Sub

    ''' <summary>
    ''' Steps through connections by 1-based index, wrapping at both ends. With 3 calls, right from
    ''' 3 gives 1 and left from 1 gives 3.
    ''' </summary>
    Private Sub btnCallLeftRight_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCallRight.Click, btnCallLeft.Click
        On Error GoTo DoError


        Dim m_CurrDevice As UCClient.Device = m_Device
        Dim nIndex As Integer = m_CurrDevice.ConnectionIndex(m_CurrConnId)

        nIndex = nIndex + IIf(UCase(sender.name) = "BTNCALLLEFT", -1, 1)
        If nIndex <= 0 Then nIndex = m_CurrDevice.ConnectionsCount
        If nIndex > m_CurrDevice.ConnectionsCount Then nIndex = 1

        m_CurrConn = m_CurrDevice.GetConnection(nIndex)
        m_CurrConnId = m_CurrConn.Id
        Redraw()

        Exit Sub
DoError:
        DealError(Err.Description & "  @  ACD.btnCallLeftRight_Click")
        Resume Next
    End Sub

    Private Sub calContact_Click(ByVal sender As Object, ByVal e As EventArgs) Handles calContact.Click
        On Error GoTo DoError

        ConnectionCommand("Contact")

        Exit Sub
DoError:
        DealError(Err.Description & "  @  ACD.calContact_Click")
        Resume Next
    End Sub
    Public Sub Translate()
        On Error GoTo DoError

        ' Reapplies the UI translation to this control's texts.
        UCClientUi.Translate(Me)

        Exit Sub
DoError:
        DealError(Err.Description & "  @  ACD.Translate")
        Resume Next
    End Sub
    ''' <summary>
    ''' Opens the dial panel and stores a template in its Tag for CONFIRM. Spaces are removed from
    ''' the verb, so "Make call" with no connection gives "MakeCall($Tel$,ConnectionId=)".
    ''' </summary>
    Public Sub ShowDial(ByVal sCommand As String, ByVal sConnId As String)
        On Error GoTo DoError

        pnlDial.Tag = Replace(sCommand, " ", "") & "($Tel$,ConnectionId=" & sConnId & ")"

        If UCase(sCommand) = "PICKUP" Then
            Label14.Text = UCClientUi.QT("Enter the number to pickup from.", False, "", "")
        Else
            Label14.Text = UCClientUi.QT("Enter the number to dial:", False, "", "")
        End If

        calRecordPic.Visible = False

        ' Brings the host window forward so the number box can take focus.
        Me.ParentForm.Activate()
        Me.ParentForm.BringToFront()

        Me.Parent.Focus()

        pnlCall.Visible = False
        pnlDial.Visible = True
        pnlDial.BringToFront()
        If pnlDial.Visible Then makTel.Focus()
        ' Setting DIAL stops KeyPressed from taking over keys typed into the box.
        m_Page = "DIAL"

        Exit Sub
DoError:
        DealError(Err.Description & "  @  CallPage.ShowDial")
        Resume Next
    End Sub
    Private Sub btnOkCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnConfirm.Click, btnBack.Click
        On Error GoTo DoError

        ' The name without its btn prefix becomes the command: btnConfirm gives Confirm and
        ' btnBack gives Back.
        ConnectionCommand(Mid(sender.name, 4))

        Exit Sub
DoError:
        DealError(Err.Description & "  @  CallPage.btnOkCancel_Click")
        Resume Next
    End Sub

    Private Sub makTel_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles makTel.TextChanged
        On Error GoTo DoError

        ' Enter confirms only once a number has been typed.
        Me.ParentForm.AcceptButton = IIf(Len(makTel.Text) > 0, btnConfirm, Nothing)

        Exit Sub
DoError:
        DealError(Err.Description & "  @  CallPage.makTel_TextChanged")
        Resume Next
    End Sub
    ''' <summary>
    ''' Owner-draws the combo. With no selection (index -1), item 0 is drawn; nothing is drawn when
    ''' the list is empty.
    ''' </summary>
    Private Sub cmbOutgoing_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles cmbOutgoing.DrawItem
        On Error GoTo DoError

        ' Use the first item when there is no selection
        Dim index As Integer = IIf(e.Index >= 0, e.Index, 0)
        Dim br As Brush = Brushes.Black
        e.DrawBackground()

        If cmbOutgoing.Items.Count > 0 Then _
        e.Graphics.DrawString(cmbOutgoing.Items(index).ToString(), e.Font, _
                           br, e.Bounds, StringFormat.GenericDefault)

        e.DrawFocusRectangle()

        Exit Sub
DoError:
        DealError(Err.Description & "  @  CallPage.cmbOutgoing_DrawItem")
        Resume Next
    End Sub

End Class
