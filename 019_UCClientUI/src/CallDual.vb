Partial Public Class CallDual
    Inherits System.Windows.Forms.UserControl

    Public Event DoAction(ByVal sAction As String, ByVal xValues As UCClient.dbPacket)
    Public Event ConnectionClick(ByVal sConnectionId As String, ByVal xConnection As UCClient.dbPacket)
    Public Event Activate(ByVal bActivate As Boolean)
    Public Event ContactChange(ByVal xContact As UCClient.dbPacket)

    ''' <summary>
    ''' Assigning this WithEvents field in Initialize attaches DeviceEvent and detaches any device
    ''' assigned before.
    ''' </summary>
    Private WithEvents m_Device As UCClient.Interfaces.IDeviceTelephony = Nothing

    Private m_CurrState As String = ""
    Private m_Prime As Boolean = True
    Private m_PrimeConnId As String = ""
    Private m_CurrConnId As String = ""
    Private m_XferConnId As String = ""
    Private m_ActiveConnId As String = ""
    Private m_Activated As Boolean = False 'Keeps track of the activated state of this control
    Private m_LastContact As UCClient.dbPacket = Nothing
    Private m_MouseOver As System.Windows.Forms.Panel = Nothing
    Private trAnswer As String = ""
    Private trComplete As String = ""
    Private trHold As String = ""

    ''' <summary>
    ''' This serializes device events so the connection ids are updated by one event at a time.
    ''' </summary>
    Private mrEvent As New Object

    Public Sub New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        UCClientUI.Translate(Me)

    End Sub

    ''' <summary>
    ''' This must run before device commands are used, because ConnectionCommand and the drop
    ''' handler call m_Device.
    ''' </summary>
    Public Sub Initialize(ByVal Device As UCClient.Interfaces.IDeviceTelephony, ByVal bPrime As Boolean)
        On Error GoTo ErrorHandler

        'set the m_device variable to use for all the device actions 
        m_Device = Device

        'set the member that will indicate this half is the prime call or the
        'consult/transfer call.
        m_Prime = bPrime


        ' The translated texts are cached because ShowConn and ShowNone swap calAction2 between
        ' these captions.
        trHold = UCClientUI.QT("Hold")
        trAnswer = UCClientUI.QT("Answer")
        trComplete = UCClientUI.QT("Complete")


        'set the shadow image from the branding
        Me.lblShadow.Image = GetBrandingImage("PanelBack")
        ' The prime half offers hang up and hold; the other half offers cancel and complete of the
        ' transfer.
        If bPrime Then
            Me.Pic.Image = My.Resources.DualLeft
            Me.calAction1.Text = UCClientUI.QT("Hangup")
            Me.calAction1.Image = My.Resources.Hangup16
            Me.calAction2.Text = trHold
            Me.calAction2.Image = My.Resources.Hold16
        Else
            Me.Pic.Image = My.Resources.DualRight
            Me.calAction1.Text = UCClientUI.QT("Cancel")
            Me.calAction1.Image = My.Resources.Cancel16
            Me.calAction2.Text = trComplete
            Me.calAction2.Image = My.Resources.Complete16
        End If

        'set the width of the back based on the size of the control when
        'first initialized, the resize then takes care of it from then on
        Call CallDual_Resize(Nothing, Nothing)

        'show the connection to see if it may have already been created 
        Call ShowConn()
        Exit Sub
ErrorHandler:
        Common.DealError(Err.Description & "  @  CallDual.Initialize")
    End Sub


    ' Re-working the calls display.
    ' This replaces the old updatecalls()
    Public Delegate Sub Delegate_ShowConn()
    Public Sub ShowConn()
        On Error GoTo ErrorHandler
        'show the connection that this dual control is using
        If Me.InvokeRequired Then
            ' Invoke blocks the calling thread until the UI thread has run ShowConn. The device
            ' event handler calls this while holding mrEvent, so the lock stays held until the UI
            ' has been redrawn.
            Me.Invoke(New Delegate_ShowConn(AddressOf ShowConn))
            Exit Sub
        End If

        If Len(m_CurrConnId) = 0 Then
            Call ShowNone()
            Exit Sub
        End If

        Dim oConn As UCClient.dbPacket = CType(m_Device, UCClient.Device).GetConnection(m_CurrConnId)
        If oConn Is Nothing Then
            'if we cant get the connection anymore, blank out variables for the call and dont show it 
            m_CurrConnId = ""
            m_CurrState = ""
            m_PrimeConnId = ""
            Call ShowNone()
            Exit Sub
        End If

        m_CurrState = oConn.Value("State")
        CallItem1.Redraw(oConn)
        CallItem1.Visible = True
        CallItem1.BringToFront()

        Me.calAction1.Enabled = True


        ' A dialback shows Answer in either half, overriding the Hold and Complete buttons.
        If m_CurrState = "DIALBACK" Then

            Me.calAction2.Enabled = True
            Me.calAction2.Image = My.Resources.Answer16
            calAction2.Tag = "ANSWER"
            Me.calAction2.Text = trAnswer

        ElseIf m_Prime Then

            ' Hold is offered only while the call is connected or conferenced.
            Me.calAction2.Enabled = (m_CurrState = "CONNECTED" Or m_CurrState = "CONFERENCED")
            Me.calAction2.Image = My.Resources.Hold16
            Me.calAction2.Tag = "HOLD"
            Me.calAction2.Text = trHold

        Else

            Me.calAction2.Enabled = True
            Me.calAction2.Image = My.Resources.Complete16
            calAction2.Tag = "COMPLETE"
            Me.calAction2.Text = trComplete

        End If

        'notify whatever is watching that this control is activated and send it the contact 
        'that this control is active on , for populating a contact history 
        RaiseActivate(True)
        ' Listeners get the activation change before the contact for the same call.
        RaiseContact(CallItem1.Contact)
        Exit Sub
ErrorHandler:
        Common.DealError(Err.Description & "  @  CallDual.ShowConn")
    End Sub


    Public Delegate Sub Delegate_ShowNone()
    Public Sub ShowNone()
        On Error GoTo ErrorHandler

        If Me.InvokeRequired Then
            ' Unlike ShowConn, this queues the work and returns straight away. When ShowNone is
            ' called from ShowConn it is already on the UI thread and runs inline.
            Me.BeginInvoke(New Delegate_ShowNone(AddressOf ShowNone))
            Exit Sub
        End If

        CallItem1.Visible = False
        Me.calAction1.Enabled = False
        Me.calAction2.Enabled = False

        If m_Prime Then
            ' Only the text is put back here, because a dialback may have changed it to Answer.
            ' The image and tag stay until ShowConn sets them again.
            Me.calAction2.Text = trHold
        End If

        RaiseActivate(False)
        RaiseContact(Nothing)
        Exit Sub
ErrorHandler:
        Common.DealError(Err.Description & "  @  basInterface.ShowNone")
    End Sub


    Private Sub m_Device_DeviceEvent(ByVal Packet As UCClient.dbPacket) Handles m_Device.DeviceEvent
        On Error GoTo ErrorHandler

        If Packet Is Nothing Then
            Exit Sub
        End If


        'variables populated from the packet 
        Dim sState As String = Packet.Value("State") 'connection state

        Dim sConnId As String = Packet.Id 'connection id


        'lock object to prevent multi-threaded access to m_Device Events
        SyncLock (mrEvent)

            ' The event name is compared in upper case, but the states below are matched exactly
            ' as sent.
            Select Case UCase(Packet.Value("Event"))

                Case "CONNECTIONREMOVE"

                    ' Every id that matches is cleared. ShowConn below then shows nothing if the
                    ' current id was cleared.
                    If m_XferConnId = sConnId Then m_XferConnId = ""
                    If m_CurrConnId = sConnId Then m_CurrConnId = ""
                    If m_PrimeConnId = sConnId Then m_PrimeConnId = ""

                Case "CONNECTIONUPDATE"

                    If sState = "HELD" Or sState = "RINGING" Then

                        If m_XferConnId = sConnId Then m_XferConnId = ""
                        If m_CurrConnId = sConnId Then m_CurrConnId = ""
                        If m_PrimeConnId = sConnId Then m_PrimeConnId = ""

                        ' HELD or RINGING means this connection no longer belongs to this half.
                        ' Every id that matches is cleared and the prime/transfer logic below is
                        ' skipped. Leaving the SyncLock through Exit Sub still releases the lock.
                        Call ShowConn()
                        Exit Sub

                    ElseIf sState = "HELDXFER" Then
                        ' HELDXFER marks this event's connection as the held leg that cancel and
                        ' complete act on.
                        m_XferConnId = Packet.Id

                    ElseIf m_XferConnId = sConnId Then
                        m_XferConnId = ""
                    End If

                    ' A disconnect never moves any id while a prime call is set, whichever
                    ' connection it is for.
                    If sState = "DISCONNECTED" And _
                        Len(m_PrimeConnId) > 0 Then
                        'nothing to change for a disconnect while the prime call is set

                    ElseIf Len(m_PrimeConnId) > 0 AndAlso _
                        m_PrimeConnId <> sConnId Then
                        'if the connection id prime is set and the connection id 
                        'doesnt match the current connection update event id, then 
                        'set the connection id to the prime (this could be a consult)
                        m_XferConnId = m_PrimeConnId

                    Else

                        ' IIf evaluates both arms. The prime id is kept while a transfer leg is
                        ' known, otherwise this event's id becomes the prime. Example: prime ""
                        ' and xfer "" with an update for "A" gives prime "A".
                        m_PrimeConnId = IIf(Len(m_XferConnId) > 0, m_PrimeConnId, sConnId)
                        If m_Prime Then m_CurrConnId = m_PrimeConnId

                    End If

                    If Not m_Prime Then
                        ' The consult half follows this event's connection only when a prime is
                        ' set and the event is for a different connection. Otherwise the current
                        ' id stays as it was.
                        m_CurrConnId = IIf(Len(m_PrimeConnId) > 0 And
                            m_PrimeConnId <> sConnId, sConnId, m_CurrConnId)
                    End If

                Case Else
                    ' Events other than remove and update return without redrawing. The lock is
                    ' still released.
                    Return
            End Select

            'else the connection update packet passed the previous filters
            'meaning its not held for consults/transfers
            'that connection needs to be shown
            Call ShowConn()

        End SyncLock

        Exit Sub
ErrorHandler:
        Common.DealError(Err.Description & "  @  CallDual.m_Device_DeviceEvent")
    End Sub


    Private Sub calAction_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        On Error GoTo ErrorHandler
        Call ConnectionCommand(sender.tag)
        Exit Sub
ErrorHandler:
        Common.DealError(Err.Description & "  @  CallDual.calAction_Click")
    End Sub

    Public Sub ConnectionCommand(ByVal sCommand As String)
        On Error GoTo ErrorHandler
        Dim sCommandName As String
        Dim sConnId As String
        Dim sDestination As String = ""
        Dim sExConnId As String

        If Len(sCommand) = 0 Then Exit Sub
        If m_Device Is Nothing Then Exit Sub

        sCommandName = sCommand
        sConnId = GetParam(sCommand, "ConnectionId")
        ' Only the first id of a comma list is kept. "a1,b2" gives "a1", and "" stays "".
        sConnId = Microsoft.VisualBasic.Left(sConnId, InStr(sConnId & ",", ",") - 1)

        'are we transferring

        If UCase(Microsoft.VisualBasic.Left(sCommandName, 16)) = "MAKECALL(CONSULT" Then sCommandName = "Consult"
        ' The lengths are the prefixes "MAKECALL(CONSULT" (16), "MAKECALL(TRANSFER" (17) and
        ' "MAKECALL(DEFLECT" (16). The renamed command has no "(" left.
        If UCase(Microsoft.VisualBasic.Left(sCommandName, 17)) = "MAKECALL(TRANSFER" Then sCommandName = "Transfer"
        If UCase(Microsoft.VisualBasic.Left(sCommandName, 16)) = "MAKECALL(DEFLECT" Then sCommandName = "Deflect"

        ' This takes the text after the first "(" up to the first comma. "Hold(x,y)" gives "x",
        ' and "Hangup" gives "" because the appended "(" is found past the end.
        sDestination = Mid(sCommandName, InStr(sCommandName & "(", "(") + 1)
        sDestination = Microsoft.VisualBasic.Left(sDestination, InStr(sDestination & ",", ",") - 1)

        ' The name is the text before the first "(". Tags such as "HOLD" have none and pass
        ' through whole.
        sCommandName = Microsoft.VisualBasic.Left(sCommandName, InStr(sCommandName & "(", "(") - 1)

        sExConnId = GetParam(sCommand, "HeldConnectionId")

        Select Case UCase(sCommandName)

            Case "ANSWER"
                m_Device.Answer(sConnId)

            Case "HANGUP"
                m_Device.Hangup(sConnId)

            Case "HOLD"
                m_Device.Hold(sConnId)

            Case "UNHOLD"
                m_Device.Unhold(sConnId)

            Case "COMPLETE"
                'if the user clicked the complete button on the call2 , then theres going to be
                'an exconnid , which is the prime call on the transfer 
                m_Device.TransferComplete(sExConnId, sConnId)

            Case "CANCEL"
                ' As with complete, the held connection goes first and this connection second.
                m_Device.TransferCancel(sExConnId, sConnId)

            Case "CONFERENCE"
                m_Device.ConferenceComplete(sExConnId, sConnId)


            Case Else

                sCommandName = sCommandName

        End Select


        Exit Sub
ErrorHandler:
        Common.DealError(Err.Description & "  @  CallDual.ConnectionCommand")
    End Sub


    Private Sub calContact_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        On Error GoTo ErrorHandler
        Call ConnectionCommand("Contact")
        Exit Sub
ErrorHandler:
        Common.DealError(Err.Description & "  @  CallDual.calContact_Click")
    End Sub

    Private Sub conAction_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        On Error GoTo ErrorHandler
        ' Only conActionCall redraws the call; any other sender runs the command held in its Tag.
        Select Case UCase(sender.name)
            Case "CONACTIONCALL"
                Call ShowConn()
            Case Else
                Call ConnectionCommand(sender.tag)
        End Select
        Exit Sub
ErrorHandler:
        Common.DealError(Err.Description & " @ CallDual.conAction_Click")
    End Sub


    Public Sub Translate()
        On Error GoTo ErrorHandler
        UCClientUI.Translate(Me)
        Exit Sub
ErrorHandler:
        Common.DealError(Err.Description & "  @  CallDual.Translate")
    End Sub


    Private Sub CallDual_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize

        On Error GoTo ErrorHandler

        'make sure the back for both actions dont extend past the end of the parent
        Me.calBack1.Width = Me.Width / 2 - 1
        Me.calBack2.Width = Me.calBack1.Width
        Me.calBack2.Left = Me.Width - Me.calBack2.Width

        'center the caption in the back panel
        Me.Caption.Left = Me.Back.Width / 2 - Me.Caption.Width / 2
        'set the left of the picture to be inside the left of the text
        'If m_Prime is true, the picture is to be to the LEFT of the text. if false, it goes to the RIGHT 
        Me.Pic.Left = CInt(IIf(m_Prime, Me.Caption.Left - Pic.Width, Me.Caption.Right))


        ' The borders are drawn from each panel's current size in calBack_Paint, so they need
        ' repainting after a resize.
        Me.Back.Invalidate()
        Me.CallPanel1.Invalidate()
        Exit Sub
ErrorHandler:
        Common.DealError(Err.Description & "  @  CallDual.Resize")
    End Sub

    Private Sub calAction1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles calAction1.Click
        On Error GoTo ErrorHandler

        ' Both buttons do nothing while this half has no current connection.
        If Len(m_CurrConnId) = 0 Then Exit Sub

        If m_Prime Then
            CType(UCClientUI.gDevice, UCClient.Interfaces.IDeviceTelephony).Hangup(m_CurrConnId)
        Else
            ' Cancel needs the held transfer leg. Without it the click does nothing.
            If Len(m_XferConnId) > 0 Then
                CType(UCClientUI.gDevice, UCClient.Interfaces.IDeviceTelephony).TransferCancel(m_XferConnId, m_CurrConnId)
            End If
        End If
        Exit Sub
ErrorHandler:
        Common.DealError(Err.Description & "  @  CallDual.calAction1_Click")
    End Sub

    Private Sub calAction2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles calAction2.Click
        On Error GoTo ErrorHandler

        If Len(m_CurrConnId) = 0 Then Exit Sub

        ' The Tag is set to "ANSWER" by ShowConn only while the call is in dialback.
        If calAction2.Tag = "ANSWER" Then
            CType(UCClientUI.gDevice, UCClient.Interfaces.IDeviceTelephony).Answer(m_CurrConnId)
        Else
            If m_Prime Then
                CType(UCClientUI.gDevice, UCClient.Interfaces.IDeviceTelephony).Hold(m_CurrConnId)
            Else
                ' Complete needs the held transfer leg, which is passed first.
                If Len(m_XferConnId) > 0 Then
                    CType(UCClientUI.gDevice, UCClient.Interfaces.IDeviceTelephony).TransferComplete(m_XferConnId, m_CurrConnId)
                End If
            End If
        End If
        Exit Sub
ErrorHandler:
        Common.DealError(Err.Description & "  @  CallDual.calAction2_Click")
    End Sub

    Private Sub CallItem1_ConnectionClick(ByVal sConnectionId As String, ByVal xConnection As UCClient.dbPacket) Handles CallItem1.ConnectionClick
        On Error GoTo ErrorHandler
        RaiseEvent ConnectionClick(sConnectionId, xConnection)
        Exit Sub
ErrorHandler:
        Common.DealError(Err.Description & "  @  CallDual.CallItem1_ConnectionClick")
    End Sub

    Public Sub RaiseActivate(ByVal bActive As Boolean)
        On Error GoTo ErrorHandler

        ' The event fires only when the state actually changes.
        If m_Activated = bActive Then Exit Sub
        m_Activated = bActive

        RaiseEvent Activate(m_Activated)
        Exit Sub
ErrorHandler:
        Common.DealError(Err.Description & "  @  CallDual.RaiseActivate")
    End Sub

    Public Sub RaiseContact(ByVal xContact As UCClient.dbPacket)
        On Error GoTo ErrorHandler

        'if there was no last contact and there is a contact supplied in this call, fire the event
        If m_LastContact Is Nothing And Not xContact Is Nothing Then
            RaiseEvent ContactChange(xContact)
            'if there was a last contact and there is no contact now, erase it...fire the event to erase
        ElseIf Not m_LastContact Is Nothing And xContact Is Nothing Then
            RaiseEvent ContactChange(xContact)
            'Else if there was not a last contact and there is no current contact, do nothing
        ElseIf m_LastContact Is Nothing Then
            ' Both are Nothing, so there is nothing to store or raise.
            Exit Sub
        ElseIf xContact.OuterXml <> m_LastContact.OuterXml Then
            RaiseEvent ContactChange(xContact)
        End If

        m_LastContact = xContact
        Exit Sub
ErrorHandler:
        Common.DealError(Err.Description & "  @  CallDual.RaiseContact")
    End Sub

    Public ReadOnly Property Activated() As Boolean
        Get
            Return m_Activated
        End Get
    End Property

    Public ReadOnly Property CurrentConnection() As UCClient.dbPacket
        Get
            Return CallItem1.Connection
        End Get
    End Property

    Public ReadOnly Property CurrentContact() As UCClient.dbPacket
        Get
            Return CallItem1.Contact
        End Get
    End Property

    Public ReadOnly Property CurrentLocal() As UCClient.dbPacket
        Get
            Return CallItem1.Local
        End Get
    End Property

    Public ReadOnly Property CallId() As String
        Get
            Return CallItem1.CallId
        End Get
    End Property

    Public ReadOnly Property Packet() As UCClient.dbPacket
        Get
            Return CallItem1.Packet
        End Get
    End Property


    Private Sub calBack_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles _
        CallPanel1.Paint, calBack1.Paint, calBack2.Paint, Back.Paint

        On Error GoTo ErrorHandler
        ' The panel under the mouse gets the stronger border. m_MouseOver is set to an action
        ' label's parent panel.
        e.Graphics.DrawRectangle(CType(IIf(sender Is m_MouseOver, Pens.CornflowerBlue, Pens.LightBlue), Pen), _
            New Rectangle(0, 0, sender.Width - 1, sender.Height - 1))
        Exit Sub
ErrorHandler:
        Common.DealError(Err.Description & "  @  CallDual.calBack_Paint")
    End Sub
    Private Sub Back_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles calAction1.MouseEnter, calAction2.MouseEnter

        On Error GoTo ErrorHandler
        m_MouseOver = sender.parent
        ' The background image is dropped while hovered and restored on leave. Invalidate repaints
        ' the border colour.
        sender.parent.BackgroundImage = Nothing
        sender.Parent.Invalidate()
        Exit Sub
ErrorHandler:
        Common.DealError(Err.Description & "  @  CallDual.Back_MouseEnter")
    End Sub
    Private Sub Back_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles calAction1.MouseLeave, calAction2.MouseLeave

        On Error GoTo ErrorHandler
        m_MouseOver = Nothing
        sender.parent.BackgroundImage = My.Resources.PresenceOps
        sender.Parent.Invalidate()
        Exit Sub
ErrorHandler:
        Common.DealError(Err.Description & "  @  CallDual.Back_MouseLeave")
    End Sub

    Private Sub CallPanel1_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles CallPanel1.DragDrop

        On Error GoTo ErrorHandler

        If Not e.Data.GetDataPresent(GetType(UCClient.dbPacket)) Then Exit Sub
        Dim oPacket As UCClient.dbPacket = e.Data.GetData(GetType(UCClient.dbPacket))


        ' A dropped call is answered if ringing or resumed if held. Other states are ignored.
        Select Case UCase(oPacket.Value("State"))
            Case "RINGING"
                m_Device.Answer(oPacket.Id)
            Case "HELD"
                m_Device.Unhold(oPacket.Id)
        End Select
        Exit Sub

ErrorHandler:
        Common.DealError(Err.Description & "  @  CallDual.CallPanel1_DragDrop")

    End Sub

    Private Sub CallPanel1_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles CallPanel1.DragOver
        On Error GoTo ErrorHandler

        If Not e.Data.GetDataPresent(GetType(UCClient.dbPacket)) Then Exit Sub

        ' The effect stays None unless a packet can actually be read from the drag data.
        e.Effect = DragDropEffects.None
        Dim oPacket As UCClient.dbPacket = e.Data.GetData(GetType(UCClient.dbPacket))
        If oPacket Is Nothing Then Exit Sub

        e.Effect = DragDropEffects.Move

        Exit Sub
ErrorHandler:
        Common.DealError(Err.Description & " @ CallDual.CallPanel1_DragOver")
    End Sub


End Class
