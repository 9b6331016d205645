' Hosts one chat conversation: a message list, a destination box and a message editor. Initialize
' sets the device and destination and loads the thread's history, and both history and live device
' events are drawn by m_Device_DeviceEvent, which keeps only packets whose thread id matches
' m_ThreadId. Typed destinations are validated on a thread-pool thread and written back,
' formatted, on the UI thread, after which m_Destinations holds the recipients SendMessage uses.
' The thread id is added to the shared m_ActiveThreads list under a lock and removed when the
' control is disposed.
Imports UCClient
Imports UCClient.Interfaces

Public Class Chat
    Inherits UserControl

    Public Event DoAction(ByVal sAction As String, ByVal xValues As dbPacket)
    Public Event EscapePressed(sender As Object, e As EventArgs)
    Public Event DestinationChanged(ByVal sDestination As String, ByVal Destinations() As MessageDestination)
    Public Event MessageReceived(ByVal sId As String, ByVal xMessage As UCClient.dbPacket)

    Private WithEvents m_Device As IDeviceMessaging = Nothing
    Private m_SendOnCtrlEnter As Boolean
    ''' <summary>
    ''' Starts as a one-element array whose element is Nothing; SetFocus allows for that.
    ''' rtbDestination_Validate replaces the whole array.
    ''' </summary>
    Private m_Destinations(0) As MessageDestination
    ''' <summary>
    ''' Only the last 36 characters are compared or stored in m_ActiveThreads, so a longer id with a
    ''' prefix still matches the same thread.
    ''' </summary>
    Private m_ThreadId As String
    ''' <summary>
    ''' Chooses the header layout for each bubble: False puts a small time-and-sender label above
    ''' it, True writes a bold RTF prefix inside the text.
    ''' </summary>
    Private bDataInMsg As Boolean = False
    ''' <summary>
    ''' Comma-separated hashes of packets already drawn, used to skip duplicates. Initialize with a
    ''' destination clears it.
    ''' </summary>
    Private m_Hashes As String = ""

    Public Sub Initialize(ByVal Device As IDeviceTelephony)
        ' Every handler in this class sends errors to DealError with a location tag, and Resume
        ' Next then carries on at the statement after the failing one.
        On Error GoTo errorhandler
        Initialize(Device, "")
        Exit Sub
errorhandler:
        DealError(Err.Description & "  @  CallPage.Initialize")
        Resume Next
    End Sub

    Public Sub Initialize(ByVal Device As IDeviceTelephony, ByVal xMessage As dbPacket)
        On Error GoTo errorhandler
        Dim xResults As dbResult
        Dim sDestination As String
        Dim xMessages As dbPacket
        Dim sMessages As String = ","

        ' Picks whom to reply to. Take ReplyAddress unless it is empty or is the current user.
        ' Otherwise take the creator's short name. That is dropped when Destination contains "@".
        ' If the result is still empty or is the current user, take Destination.
        If xMessage Is Nothing Then xMessage = New dbPacket
        Me.pnlMessages.Controls.Clear()
        Me.msgCreate.Text = ""
        sDestination = UCase(xMessage.Value("ReplyAddress"))
        If Len(sDestination) = 0 Or (Not (gSession.User Is Nothing) AndAlso UCase(gSession.User.Value("ShortName")) = sDestination) Then
            sDestination = UCase(xMessage.Value("CreateUser\ShortName"))
            If InStr(xMessage.Value("Destination"), "@") > 0 Then sDestination = ""
            If Len(sDestination) = 0 Or (Not (gSession.User Is Nothing) AndAlso UCase(gSession.User.Value("ShortName")) = sDestination) Then
                sDestination = UCase(xMessage.Value("Destination"))
            End If
        End If
        ' This call sets m_Device, clears the panel and hashes, and starts destination validation.
        ' The lines after it then replace its new thread id with the message's own thread id.
        Me.Initialize(Device, sDestination)
        m_ThreadId = xMessage.Value("ThreadMessageId", Common.GetGuid(False))
        If Len(xMessage.Value("ThreadMessageId")) = 0 Then xMessage.Value("ThreadMessageId") = m_ThreadId
        SyncLock m_ActiveThreads
            m_ActiveThreads &= Strings.Right(m_ThreadId, 36) & ","
        End SyncLock

        Me.pnlMessages.SuspendLayout()
        ' Loads up to 100 stored messages of the thread. Block "1" makes any cross-thread call
        ' wait for each one to be drawn, which keeps their order. Event is forced to MESSAGEUPDATE
        ' so the handler does not discard them.
        xResults = m_Device.GetMessages(New dbFilter("ThreadMessageId", m_ThreadId), 100)
        If xResults.Success Then
            For Each xMessages In xResults.Entities
                sMessages &= xMessages.Id & ","
                xMessages.Value("Event") = "MESSAGEUPDATE"
                xMessages.Value("Block") = "1"
                m_Device_DeviceEvent(xMessages)
            Next
        End If
        ' The given message is drawn only if its id was not among the loaded ones. The handler
        ' also exits unless its own Event is MESSAGEUPDATE or MESSAGEREMOVE.
        If InStr(sMessages, Strings.Right(xMessage.Id, 36) & ",", CompareMethod.Text) = 0 Then
            m_Device_DeviceEvent(xMessage)
        End If
        Me.pnlMessages.ResumeLayout()
        Exit Sub
errorhandler:
        DealError(Err.Description & "  @  CallPage.Initialize2")
        Resume Next
    End Sub

    Public Sub Initialize(ByVal Device As IDeviceTelephony, ByVal sDestination As String)
        On Error GoTo errorhandler
        m_Device = Device
        m_ThreadId = Common.GetGuid(False)
        Me.pnlMessages.Controls.Clear()
        m_Hashes = ""
        SyncLock m_ActiveThreads
            m_ActiveThreads &= Strings.Right(m_ThreadId, 36) & ","
        End SyncLock
        Me.msgCreate.Text = ""
        ' Removes the user's own short name. For example, with ShortName "AL", "BOB; AL" becomes "
        ' BOB; AL;", then " BOB;", then "BOB;" after trimming. The Replace is case-sensitive.
        sDestination = Trim(Replace(" " & sDestination & ";", " " & gSession.User.Value("ShortName") & ";", ""))
        Me.rtbDestination.Text = Replace(sDestination, "; ;", ";")
        ' Leave clears the box and queues validation, which refills it part by part.
        Me.rtbDestination_Leave(Nothing, Nothing)
        Exit Sub
errorhandler:
        DealError(Err.Description & "  @  CallPage.Initialize3")
        Resume Next
    End Sub

    Public Sub Translate()
        On Error GoTo errorhandler
        UCClientUi.Translate(Me)
        ' Redoes the layout, since translation can flip RightToLeft.
        Me.Chat_Resize(Nothing, Nothing)
        Exit Sub
errorhandler:
        DealError(Err.Description & "  @  Chat.Translate")
        Resume Next
    End Sub

    Property SendOnCtrlEnter As Boolean
        Get
            Return m_SendOnCtrlEnter
        End Get
        Set(ByVal value As Boolean)
            m_SendOnCtrlEnter = value
        End Set
    End Property

    Private Sub msgCreate_CtrlEnterPressed(sender As Object, e As EventArgs) Handles msgCreate.CtrlEnterPressed
        On Error GoTo errorhandler
        Dim MsgText As New ctlMessage3
        Dim lblInfo As Label
        ' Drops the last character before sending, so msgCreate.Text then holds the text to echo.
        Me.msgCreate.RemoveLastCharacter()
        Me.SendMessage()
        ' Shows the sent text at once as a local bubble; the device's own echo is not relied on
        ' for display.
        If bDataInMsg = False Then
            lblInfo = New Label
            lblInfo.Dock = DockStyle.Top
            lblInfo.Height = 10
            lblInfo.Text = Format(Now, "t") & " " & UCClientUi.QT("Me", False, "", "")
            lblInfo.Font = New Font(Me.Font.FontFamily, 7, FontStyle.Regular)
            lblInfo.ForeColor = Color.Navy
            lblInfo.RightToLeft = UCClientUi.gTranslate.RightToLeft
            lblInfo.Parent = Me.pnlMessages
            ' With Dock Top, the control at the front of the z-order is docked last. Bringing the
            ' label and then the bubble to front therefore stacks them below the earlier entries,
            ' in time order.
            lblInfo.BringToFront()
            lblInfo.Visible = True
        End If
        MsgText.Dock = DockStyle.Top
        MsgText.Height = 30
        MsgText.MessageColor = Color.White
        MsgText.Text = Me.msgCreate.Text
        MsgText.rtb.ForeColor = Color.Navy
        MsgText.rtb.SelectionStart = 0
        MsgText.rtb.SelectionLength = 0
        If bDataInMsg = True Then MsgText.rtb.SelectedRtf = "{\rtf1 \b " & UCClientUi.QT("Me: ", False, "", "") & "\b0 (" & Format(Now, "t") & "): }"
        MsgText.Parent = Me.pnlMessages
        MsgText.BringToFront()
        MsgText.Visible = True
        MsgText.AllowExpand = True
        MsgText.Readonly = True
        MsgText.SizeToFit()
        Me.pnlMessages.ScrollControlIntoView(MsgText)
        ' Lets pending window messages run so the new bubble is laid out and scrolled before the
        ' editor is cleared.
        Application.DoEvents()
        Me.msgCreate.Clear()
        Exit Sub
errorhandler:
        DealError(Err.Description & "  @  Chat.msgCreate_CtrlEnterPressed")
        Resume Next
    End Sub

    Public Function SendMessage() As Boolean
        On Error GoTo errorhandler
        Dim i As Integer
        Dim xMsg As New dbPacket("Values")
        xMsg.Value("Text") = Me.msgCreate.Text
        ' With more than one destination slot, ReplyAddress lists the sender and the typed
        ' destinations. Initialize reads ReplyAddress on the receiving side, removing the
        ' receiver's own name.
        If Me.m_Destinations.Length > 1 And Not gSession.User Is Nothing Then
            xMsg.Value("ReplyAddress") = gSession.User.Value("ShortName") & "; " & Me.rtbDestination.Text
        End If
        xMsg.Value("ThreadMessageId") = m_ThreadId
        For i = 0 To Me.m_Destinations.Length - 1
            ' Sends one copy per destination. Empty short names are skipped; a trailing ";" in the
            ' box produces such an empty part.
            If Len(m_Destinations(i).ShortName) Then m_Device.SendMessage(m_Destinations(i).ShortName, xMsg)
        Next
        Exit Function
errorhandler:
        DealError(Err.Description & "  @  Chat.SendMessage")
        Resume Next
    End Function

    Private Sub msgCreate_EnterPressed(sender As Object, e As EventArgs) Handles msgCreate.EnterPressed
        On Error GoTo errorhandler
        ' With SendOnCtrlEnter set, a plain Enter does not send; only the Ctrl+Enter handler does.
        If m_SendOnCtrlEnter Then Exit Sub
        msgCreate_CtrlEnterPressed(sender, e)
        Exit Sub
errorhandler:
        DealError(Err.Description & "  @  Chat.msgCreate_EnterPressed")
        Resume Next
    End Sub

    Private Sub m_Device_DeviceEvent(ByVal Packet As dbPacket) Handles m_Device.DeviceEvent
        On Error GoTo errorhandler
        Dim dSent As DateTime
        Dim sTime As String
        Dim xColor As Color = Color.Black
        Dim MsgText As ctlMessage3
        Dim lblInfo As Label
        Dim sHash As String

        If Me.ParentForm Is Nothing Then Exit Sub
        ' Packets for other threads are ignored, so several Chat controls can share one device.
        If Strings.Right(Packet.Value("ThreadMessageId"), 36) <> Strings.Right(m_ThreadId, 36) Then Exit Sub

        Select Case UCase(Packet.Value("Event"))
            Case "MESSAGEUPDATE"
                ' Raised only on the UI thread, once the packet has been marshalled below.
                If Not Me.ParentForm.InvokeRequired Then RaiseEvent MessageReceived(Packet.Id, Packet)
            ' MESSAGEREMOVE goes through the same drawing path below, but does not raise
            ' MessageReceived.
            Case "MESSAGEREMOVE"
            Case Else
                'this isn't a message, let's get outta here
                Exit Sub
        End Select

        If Me.ParentForm.InvokeRequired Then
            'marshall to the UI thread
            If IsTrue(Packet.Value("Block")) Then
                Me.ParentForm.Invoke(New Delegate_Device_DeviceEvent(AddressOf m_Device_DeviceEvent), New Object() {Packet})
            Else
                Me.ParentForm.BeginInvoke(New Delegate_Device_DeviceEvent(AddressOf m_Device_DeviceEvent), New Object() {Packet})
            End If
            Exit Sub
        End If

        ' A missing Sent value falls back to the current time.
        dSent = Packet.Value("Sent", Now)
        dSent = dSent.ToLocalTime

        sHash = Packet.Value("Hash")
        If Len(sHash) > 0 Then
            ' Duplicate check by substring search in the comma list; a packet with no hash is
            ' always drawn.
            If InStr(m_Hashes, sHash) > 0 Then Exit Sub
            m_Hashes &= sHash & ","
        End If
        ' Messages from another day show the short date and today's messages show the short time.
        ' For example, yesterday at 14:05 shows the date only.
        sTime = Format(dSent, IIf(dSent.Date <> Now.Date, "d", "t"))

        If bDataInMsg = False Then
            lblInfo = New Label
            lblInfo.Dock = DockStyle.Top
            lblInfo.Height = 10
            lblInfo.Font = New Font(Me.Font.FontFamily, 7, FontStyle.Regular)
            ' The user's own messages get a navy "Me" header and navy body text (xColor). Other
            ' messages show the creator's name in dark grey.
            If (Not gSession.User Is Nothing) AndAlso gSession.User.Value("ShortName") = Packet.Value("CreateUser\ShortName") Then
                lblInfo.Text = Format(dSent, IIf(dSent.Date <> Now.Date, "d", "t")) & " " & UCClientUi.QT("Me", False, "", "")
                lblInfo.ForeColor = Color.Navy
                lblInfo.AutoSize = True
                xColor = Color.Navy
            Else
                lblInfo.Text = Format(dSent, IIf(dSent.Date <> Now.Date, "d", "t")) & " " & Packet.Value("CreateUser\Name")
                lblInfo.ForeColor = Color.FromArgb(64, 64, 64)
                lblInfo.AutoSize = True
            End If
            lblInfo.Parent = pnlMessages
            lblInfo.BringToFront()
            lblInfo.Visible = True
        End If


        MsgText = New ctlMessage3
        MsgText.Dock = DockStyle.Top
        MsgText.Height = 30
        MsgText.Text = Packet.Value("Body")
        MsgText.rtb.ForeColor = xColor
        If bDataInMsg = True Then MsgText.rtb.SelectedRtf = "{\rtf1 \b " & Packet.Value("CreateUser\Name") & " \b0 (" & sTime & "): }"
        MsgText.MessageColor = Color.White
        MsgText.Parent = pnlMessages
        MsgText.BringToFront()
        MsgText.Visible = True
        MsgText.AllowExpand = True
        MsgText.Readonly = True
        MsgText.SizeToFit()
        ' Marks the packet read only after its bubble has been added.
        m_Device.SetRead("Message", Packet.Id, True)
        Me.pnlMessages.ScrollControlIntoView(MsgText)

        Exit Sub
errorhandler:
        DealError(Err.Description & "  @  Chat.m_Device_DeviceEvent")
        Resume Next
    End Sub

    ''' <summary>
    ''' Resets the whole box to the regular font while editing, clearing the underline and strikeout
    ''' marks from the last validation.
    ''' </summary>
    Private Sub rtbDestination_Enter(sender As Object, e As EventArgs) Handles rtbDestination.Enter
        On Error GoTo errorhandler
        rtbDestination.SelectionStart = 0
        rtbDestination.SelectionLength = Len(rtbDestination.Text)
        rtbDestination.SelectionFont = New Font(rtbDestination.Font.Name, rtbDestination.Font.Size, FontStyle.Regular)
        rtbDestination.SelectionLength = 0
        Exit Sub
errorhandler:
        DealError(Err.Description & " @ Chat.rtbDestination_Enter")
        Resume Next
    End Sub

    Private Sub rtbDestination_Leave(sender As Object, e As EventArgs) Handles rtbDestination.Leave
        On Error GoTo errorhandler
        Dim sDest As String = rtbDestination.Text

        ' The box is emptied here and rebuilt one part at a time by rtbDestination_Update once
        ' validation reports back.
        rtbDestination.Text = ""
        Threading.ThreadPool.QueueUserWorkItem(AddressOf rtbDestination_Validate, sDest)  'split this off so it could happen on a separate thread and not freeze the UI while it occurrs
        Exit Sub
errorhandler:
        DealError(Err.Description & " @ ctlMessage.rtbDestination_Leave")
        Resume Next
    End Sub

    Public Sub rtbDestination_Validate(ByVal state As Object)
        On Error GoTo errorhandler
        Dim sParts As String()
        Dim sPart As String
        Dim i As Integer
        Dim sKeep As String
        Dim xResult As UCClient.Interfaces.ValidationResult
        Dim xDests() As MessageDestination

        sKeep = state
        ' For example, "BOB;" splits into "BOB" and "", so two destinations are built and the
        ' empty one is still validated and shown.
        sParts = sKeep.Split(";")
        sKeep = ""
        i = 0
        ReDim xDests(sParts.Length - 1)
        For Each sPart In sParts
            sPart = Trim(sPart)
            xResult = m_Device.ValidateDestination(sPart, False)
            xDests(i) = New MessageDestination
            xDests(i).ShortName = sPart
            i += 1
            ' m_Destinations is swapped in only after the last part, so SendMessage never sees a
            ' half-filled array.
            If i = sParts.Length Then m_Destinations = xDests

            ' Each part goes back to the UI thread with its validity (xResult > 0). BeginInvoke
            ' keeps parts in split order, but this thread does not wait.
            Me.BeginInvoke(New delegate_rtbDestination_Update(AddressOf Me.rtbDestination_Update), New Object() {sPart, (xResult > 0)})
        Next
        Exit Sub
errorhandler:
        DealError(Err.Description & " @ ctlMessage.rtbDestination_Validate")
        Resume Next
    End Sub

    Delegate Sub delegate_rtbDestination_Update(sText As String, bValid As Boolean)
    Public Sub rtbDestination_Update(sText As String, bValid As Boolean)
        On Error GoTo errorhandler
        ' Example: with "BOB" present, pos 3 becomes 5 after "; " is added. Appending "ANN" then
        ' selects characters 5 to 7 for formatting.
        Dim pos As Integer = Len(rtbDestination.Text)
        If pos > 0 Then
            rtbDestination.AppendText("; ")
            pos += 2
        End If
        rtbDestination.AppendText(sText)
        rtbDestination.SelectionStart = pos
        rtbDestination.SelectionLength = Len(sText)
        ' Valid destinations are underlined and invalid ones struck out. The caret is then reset
        ' to the end in the regular font, so later typing is unformatted.
        If bValid Then
            rtbDestination.SelectionFont = New Font(rtbDestination.Font.Name, rtbDestination.Font.Size, FontStyle.Underline)
        Else
            rtbDestination.SelectionFont = New Font(rtbDestination.Font.Name, rtbDestination.Font.Size, FontStyle.Strikeout)
        End If
        rtbDestination.SelectionStart = Len(rtbDestination.Text)
        rtbDestination.SelectionLength = 0
        rtbDestination.SelectionFont = New Font(rtbDestination.Font.Name, rtbDestination.Font.Size, FontStyle.Regular)
        ' Raised once per validated part; the list is replaced once every part is validated.
        RaiseEvent DestinationChanged(rtbDestination.Text, m_Destinations)
        Exit Sub
errorhandler:
        DealError(Err.Description & " @ ctlMessage.rtbDestination_Update")
        Resume Next
    End Sub

    Private Sub Chat_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        On Error GoTo errorhandler
        MyBase.Dispose()
        SyncLock m_ActiveThreads
            ' Only the comma-bounded form ",id," is removed, replaced by one comma, and the match
            ' ignores case.
            m_ActiveThreads = Replace(m_ActiveThreads, "," & Strings.Right(m_ThreadId, 36) & ",", ",", , , CompareMethod.Text)
        End SyncLock
        m_Device = Nothing
        Exit Sub
errorhandler:
        DealError(Err.Description & " @ ctlMessage.Chat_Disposed")
        Resume Next
    End Sub

    Private Sub pnlDestination_Paint(sender As Object, e As PaintEventArgs) Handles pnlDestination.Paint
        On Error GoTo errorhandler
        MyBase.OnPaint(e)

        Dim gfx As Graphics = e.Graphics
            ' Paints a white background, a solid line along the top edge and a dotted line two
            ' pixels above the bottom edge. Each pen is disposed after use.
            gfx.Clear(Color.White)
            Dim penLine As New Pen(Color.SlateBlue)
            gfx.DrawLine(penLine, 0, 0, pnlDestination.Width, 0)
            penLine.Dispose()
            penLine = New Pen(Color.FromArgb(&HFF7B9EBD))
            penLine.DashStyle = Drawing2D.DashStyle.Dot
            gfx.DrawLine(penLine, 2, pnlDestination.Height - 2, pnlDestination.Width - 2, pnlDestination.Height - 2)
            penLine.Dispose()
        Exit Sub
errorhandler:
        DealError(Err.Description & " @ ctlMessage.pnlDestination_Paint")
        Resume Next
    End Sub

    Public Function SetFocus() As Boolean
        On Error GoTo errorhandler
        ' Focus goes to the destination box only when nothing is typed there and no first
        ' destination is set. Otherwise it goes to the message editor.
        If Len(Me.rtbDestination.Text) = 0 AndAlso (Me.m_Destinations(0) Is Nothing OrElse Len(Me.m_Destinations(0).ShortName) = 0) Then
            Me.rtbDestination.Focus()
        Else
            Me.msgCreate.Focus()
        End If
        Exit Function
errorhandler:
        DealError(Err.Description & " @ ctlMessage.SetFocus")
        Resume Next
    End Function

    Private Sub Chat_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        On Error GoTo errorhandler
        ' Stacks the controls from the bottom up: the editor at the bottom, the destination bar
        ' above it, and the message panel filling the space above that.
        Me.msgCreate.Width = Me.Width
        Me.msgCreate.Top = Me.Height - Me.msgCreate.Height
        Me.pnlDestination.Width = Me.Width
        Me.pnlDestination.Top = Me.msgCreate.Top - Me.pnlDestination.Height
        Me.pnlMessages.Size = New Size(Me.Width, Me.pnlDestination.Top)
        ' In right-to-left layout the picker button sits at the left and the label at the right.
        ' Otherwise the button is 24 pixels from the right edge. The box spans the gap between
        ' them, less 2 pixels.
        If UCClientUi.gTranslate.RightToLeft Then
            Me.btnDest.Left = 1
            Me.lDest.Left = Me.Width - Me.lDest.Width
            Me.rtbDestination.Left = Me.btnDest.Right + 1
            Me.rtbDestination.Width = Me.lDest.Left - Me.rtbDestination.Left - 2
        Else
            Me.btnDest.Left = Me.Width - 24
            Me.rtbDestination.Left = Me.lDest.Right
            Me.rtbDestination.Width = Me.btnDest.Left - Me.rtbDestination.Left - 2
        End If
        Me.pnlDestination.Invalidate()
        Exit Sub
errorhandler:
        DealError(Err.Description & " @ ctlMessage.Chat_Resize")
        Resume Next
    End Sub

    Private Sub btnDest_Click(sender As Object, e As EventArgs) Handles btnDest.Click
        On Error GoTo errorhandler
        Dim xResults As dbResult
        Dim xPeer As dbPacket

        xResults = SelectPeers("", Nothing, True)
        If xResults.Success Then
            For Each xPeer In xResults.Entities
                ' Each chosen short name is appended with a ";" separator; for example, "BOB" plus
                ' ANN becomes "BOB;ANN;". A peer with an empty Id adds only a ";".
                If Strings.Right(Me.rtbDestination.Text, 1) <> ";" Then Me.rtbDestination.Text &= ";"
                If Len(xPeer.Id) > 0 Then Me.rtbDestination.Text &= xPeer.Value("ShortName") & ";"
            Next
            ' Revalidates the updated list in the same way as leaving the box.
            Me.rtbDestination_Leave(Nothing, Nothing)
        End If
        Me.msgCreate.Focus()
        Exit Sub
errorhandler:
        DealError(Err.Description & " @ ctlMessage.btnDest_Click")
        Resume Next
    End Sub

    Private Sub msgCreate_EscapePressed(sender As Object, e As EventArgs) Handles msgCreate.EscapePressed
        On Error GoTo errorhandler
        RaiseEvent EscapePressed(sender, e)
        Exit Sub
errorhandler:
        DealError(Err.Description & " @ ctlMessage.btnDest_Click")
        Resume Next
    End Sub

    ''' <summary>
    ''' One recipient. The validation in this class fills only ShortName.
    ''' </summary>
    Public Class MessageDestination
        Public ShortName As String = ""
        Public Name As String = ""
        Public EntityId As String = ""
        Public EntityType As String = ""
    End Class

    ''' <summary>
    ''' Used to send a device packet back to m_Device_DeviceEvent on the form's UI thread.
    ''' </summary>
    Public Delegate Sub Delegate_Device_DeviceEvent(ByVal Packet As UCClient.dbPacket)

End Class
