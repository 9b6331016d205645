' A WinForms user control that shows the presence of one entity as a row: a state picture with the
' availability and direction pictures stacked on top of it, a short name, a name and a second line
' chosen by Style. Initialize loads either a device/user packet from the session or a Peer, then
' attaches to RingTimer. Updated events from whichever entity is held are moved onto the UI thread
' and call Redraw, which compares cached state, direction and availability with the packet and
' only swaps pictures when they change. RingTimer_Tick blinks the state picture for RINGING and
' HELD, and a right-click builds a menu of actions whose choice is raised as DoAction.
Option Explicit On

Imports UCClient
Imports UCClientUI.UCClientUi


<System.Obsolete("This class will be phased out")> _
Public Class Presence
    ''' <summary>
    ''' Set by Initialize to the requested type or "PEER"; used as the fallback for the packet's
    ''' Type attribute and as the picture family in Redraw(sDirective) and RingTimer_Tick.
    ''' </summary>
    Public EntityType As String = ""

    ''' <summary>
    ''' When both m_Device and m_Peer are set, m_Peer wins in Entity, in Redraw and in the actions
    ''' menu.
    ''' </summary>
    Public WithEvents m_Device As UCClient.Entity
    Public WithEvents m_Peer As UCClient.Peer

    Private WithEvents m_Menu As ContextMenuStrip

    '------------------------------------------------------------------------------------
    Public Event DoAction(sAction As String, xValues As dbPacket)

    Private m_Style As PresenceStyles = PresenceStyles.SingleLine
    ''' <summary>
    ''' SingleLine makes the row 24 px tall and shows the state in txtState; every other style makes
    ''' it 44 px and hides txtState so the second line carries the text. The setter then redraws so
    ''' the second line matches the new style.
    ''' </summary>
    Friend Property Style As PresenceStyles
        Get
            Return m_Style
        End Get
        Set(value As PresenceStyles)
            m_Style = value


            If m_Style = PresenceStyles.SingleLine Then
                Me.Height = 24

                txtState.Visible = True


            Else
                Me.Height = 44

                txtState.Visible = False

            End If

            Redraw()

        End Set
    End Property

    Private m_Alignment As Alignments = Alignments.LeftAligned
    Friend Property Alignment As Alignments
        Get
            Return m_Alignment
        End Get
        Set(value As Alignments)
            m_Alignment = value

            Redraw()

        End Set
    End Property

    ' ** Public functions and properties
    ' These functions make up the public interface

    ReadOnly Property Valid As Boolean
        Get
            ' True as soon as either reference is set; the packet's contents, such as its Id, are
            ' not checked.
            Return ((Not (m_Device Is Nothing)) Or (Not (m_Peer Is Nothing)))
        End Get
    End Property

    ''' <summary>
    ''' Holds the last State drawn, so Redraw only replaces the picture on a change; RingTimer_Tick
    ''' also reads it to decide whether to blink.
    ''' </summary>
    Private m_State As String = ""
    ReadOnly Property State As String
        Get
            Return m_State
        End Get
    End Property

    ReadOnly Property Entity As dbPacket
        Get
            If (Not (m_Peer Is Nothing)) Then Return m_Peer

            Return m_Device
        End Get
    End Property


    ' ** Constructor / Destructor functions

    Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Private Sub Status_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        On Error GoTo L0
        Exit Sub
L0:     DealError(Err.Description & "  @  PresenceItem.Status_Load")
        Resume Next
    End Sub

    '------------------------------------------------------------------------------------

    ' Fields
    Private m_Availability As String = ""
    Private m_Message As String = ""
    ''' <summary>
    ''' Like m_State, these caches start empty, so the first packet drawn sets those pictures unless
    ''' its value is also empty.
    ''' </summary>
    Private m_Direction As String = ""

    '------------------------------------------------------------------------------------
    ' initialize GUI, get filter & fields from first selected entry
    '------------------------------------------------------------------------------------
    Function Initialize(sEntityType As String, _Filter As UCClient.dbFilter) As Boolean
        ' Every method uses this pattern: the GoTo skips the handler, and on an error DealError
        ' logs the message with its location and Resume Next carries on after the failing
        ' statement. For example, if dbGetEntity fails, m_Device stays Nothing, Redraw shows
        ' "Unknown" and the function still returns True.
        On Error GoTo L0
        GoTo L1
L0:     DealError(Err.Description & "  @  PresenceItem.Initialize")
        Resume Next
L1:
        Dim sFields As String = ""

        'selected object
        m_Device = Nothing

        EntityType = sEntityType

        'build a lot of fields in one call, all fields needed are retrieved in one call
        Select Case UCase(sEntityType)
            ' DEVICE and USER ask for the same fields in one call; any other type returns False
            ' with m_Device already cleared and EntityType already changed.
            Case "DEVICE"
                sFields = "Id,ShortName,Name,State,DirectionState,ContactState,Availability,Message"

            Case "USER"
                sFields = "Id,ShortName,Name,State,DirectionState,ContactState,Availability,Message"
            Case Else
                Return False
        End Select

        ' These checks run after the resets above, so a False return leaves the control showing no
        ' entity.
        If (_Filter Is Nothing) Then Return False
        If (gSession Is Nothing) Then Return False

        m_Device = gSession.dbGetEntity(sEntityType, _Filter, New dbFields(sFields), True)

        Redraw()

        ' From here RingTimer_Tick receives the timer's quarter ticks, which drive the blinking.
        RingTimer.AttachEvent(AddressOf RingTimer_Tick)

        Return True

    End Function

    ''' <summary>
    ''' Peer variant: m_Device is not cleared here, so a peer set later takes precedence over any
    ''' earlier device.
    ''' </summary>
    Function Initialize(sPeerId As String) As Boolean
        On Error GoTo L0
        GoTo L1
L0:     DealError(Err.Description & "  @  PresenceItem.Initialize2")
        Resume Next
L1:
        m_Peer = New Peer(sPeerId, True)

        EntityType = "PEER"

        Redraw()

        RingTimer.AttachEvent(AddressOf RingTimer_Tick)

        Return True

    End Function

    Private Sub Device_Removed(sEntityId As String) Handles m_Device.Removed, m_Peer.Removed
        On Error GoTo L0
        Exit Sub
L0:     DealError(Err.Description & "  @  PresenceItem.Device_Removed")
        Resume Next
    End Sub


    Private Sub Device_Updated(sEntityId As String, Packet As dbPacket, sChanges As String) Handles m_Device.Updated, m_Peer.Updated
        On Error GoTo L0
        GoTo L1
L0:     DealError(Err.Description & "  @  PresenceItem.Device_Updated")
        Resume Next
L1:
        ' Updates may arrive off the UI thread; BeginInvoke queues this same handler on the UI
        ' thread and returns at once, and the queued call then redraws. The Packet and sChanges
        ' arguments are not used; Redraw reads the held entity again.
        If Me.InvokeRequired Then
            Me.BeginInvoke(New Delegate_ItemUpdated(AddressOf Device_Updated), sEntityId, Packet, sChanges)
            Exit Sub
        End If
        Redraw()

    End Sub

    '------------------------------------------------------------------------------------
    ' draw the item (when loaded or when one value is changed)
    '------------------------------------------------------------------------------------
    Sub Redraw()
        On Error GoTo L0
        GoTo L1
L0:     DealError(Err.Description & "  @  PresenceItem.Redraw")
        Resume Next
L1:
        'draw label
        Dim sEntityType As String

        ' Draws from the peer when one is set, otherwise from the device.
        Dim Packet As dbPacket = m_Peer
        If (Packet Is Nothing) Then Packet = m_Device
        If (Packet Is Nothing) Then
            picState.Image = EntityPicture(EntityType, "UNKNOWN", 0)

            txtShortName.Text = ""
            txtName.Text = QT("Unknown", False, "", "")
            Exit Sub

        End If


        ' The packet's Type attribute decides the picture family, falling back to EntityType when
        ' the packet has none.
        sEntityType = Packet.Attribute("Type", EntityType)


        If (txtShortName.Text <> Packet.Value("ShortName", Nothing)) Then txtShortName.Text = Packet.Value("ShortName", Nothing)
        If (txtName.Text <> Packet.Value("Name", Nothing)) Then txtName.Text = Packet.Value("Name", Nothing)
        ' When both names are equal, the name moves to the short name's position and the short
        ' name is blanked, so "Reception"/"Reception" shows once. On the next Redraw the blank
        ' short name differs from the packet, is filled again and is blanked again.
        If (txtShortName.Text = txtName.Text) Then txtName.Left = txtShortName.Left : txtShortName.Text = ""

        'change state
        If (m_State <> Packet.Value("State", "UNKNOWN")) Then
            m_State = Packet.Value("State", "UNKNOWN")

            ' Devices and users get a state picture from EntityPicture. Other types, such as
            ' peers, use m_Peer.Picture, but only when the packet has an Id.
            If (sEntityType = "DEVICE") Or (sEntityType = "USER") Then
                picState.SizeMode = Windows.Forms.PictureBoxSizeMode.CenterImage
                picState.Height = 20
                picState.Image = EntityPicture(sEntityType, m_State, 0)

            Else

                If (Len(Packet.Id) > 0) Then
                    picState.SizeMode = Windows.Forms.PictureBoxSizeMode.CenterImage
                    picState.Height = 20
                    picState.Image = m_Peer.Picture

                End If

            End If

        End If

        'change direction
        If (m_Direction <> Packet.Value("DirectionState", "")) Then
            m_Direction = Packet.Value("DirectionState", "")

            picDirection.Image = EntityPicture("Direction", m_Direction, 0)

        End If

        'change avail
        If (m_Availability <> Packet.Value("Availability", "")) Then
            m_Availability = Packet.Value("Availability", "")

            picAvailability.Image = EntityPicture("Availability", m_Availability, 0)

        End If


        ' The second line depends on Style. Status falls back from AbsenceText to Availability to
        ' State, so a packet with no AbsenceText shows its availability. Mid$ keeps at most the
        ' first 50 characters.
        Select Case m_Style

            Case PresenceStyles.SingleLine

                txtSecondLine.Text = ""
                txtState.Text = Proper(Mid$(Packet.Value("State", Nothing), 1, 50), False)

            Case PresenceStyles.Status
                txtSecondLine.Text = Proper(Mid$(Packet.Value("AbsenceText", Packet.Value("Availability", Packet.Value("State", Nothing))), 1, 50), False)

            Case PresenceStyles.ContactName
                txtSecondLine.Text = Packet.Value("ContactState", Nothing)

            Case PresenceStyles.Department
                txtSecondLine.Text = "Department"

            Case PresenceStyles.SkillGroup
                txtSecondLine.Text = "Skill group"

        End Select
        ' Availability and message are always refreshed regardless of style; the message is cut to
        ' 100 characters.
        txtAvailability.Text = Proper(Mid$(Packet.Value("Availability", Nothing), 1, 50), False)
        txtMessage.Text = Proper(Mid$(Packet.Value("AbsenceText", Nothing), 1, 100), False)


        'and this wants to go on top
        'need to set parent before can do properties of picinpic
        picAvailability.Parent = picState
        ' Parenting puts availability inside the state picture and direction inside availability,
        ' each at the top-left, so the three images overlay one another. This runs on every Redraw
        ' that has a packet.
        picAvailability.Location = New Point(0, 0)
        picDirection.Parent = picAvailability
        picDirection.Location = New Point(0, 0)

        picAvailability.BringToFront()

    End Sub

    '------------------------------------------------------------------------------------
    'Change or set fields, if called as control is intialized
    '------------------------------------------------------------------------------------
    Sub Redraw(Packet As dbPacket)
        ' Merges a packet into m_Device field by field: each field takes the packet's value and
        ' falls back to the current device value. For example, a packet with only State changes
        ' State and keeps the names.
        On Error GoTo L0
        GoTo L1
L0:     DealError(Err.Description & "  @  PresenceItem.Redraw2")
        Resume Next
L1:
        ' Packets that are Nothing or have an empty Id are ignored, so no blank device is created.
        If (Packet Is Nothing) Then Exit Sub

        If (Len(Packet.Id) = 0) Then Exit Sub

        ' With no device yet, one is built from the packet itself, and the copies below then
        ' mostly reassign the same values.
        If (m_Device Is Nothing) Then m_Device = New UCClient.Entity(Packet, Nothing)

        m_Device.Value("Id", Nothing) = Packet.Value("Id", m_Device.Value("Id", Nothing))
        m_Device.Value("ShortName", Nothing) = Packet.Value("ShortName", m_Device.Value("ShortName", Nothing))
        m_Device.Value("Name", Nothing) = Packet.Value("Name", m_Device.Value("Name", Nothing))
        m_Device.Value("State", Nothing) = Packet.Value("State", m_Device.Value("State", Nothing))
        m_Device.Value("DirectionState", Nothing) = Packet.Value("DirectionState", m_Device.Value("DirectionState", Nothing))
        m_Device.Value("Availability", Nothing) = Packet.Value("Availability", m_Device.Value("Availability", Nothing))
        m_Device.Value("DirectionState", Nothing) = Packet.Value("DirectionState", m_Device.Value("DirectionState", Nothing))
        m_Device.Value("ContactState", Nothing) = Packet.Value("ContactState", m_Device.Value("ContactState", Nothing))
        m_Device.Value("AbsenceText", Nothing) = Packet.Value("AbsenceText", m_Device.Value("AbsenceText", Nothing))

        ' Pushes the name at least 30 px past the short name's width. For example, a width of 60
        ' with the name at 50 moves the name to 90.
        txtName.Left = Math.Max(txtShortName.Width + 30, txtName.Left)

        Redraw()

    End Sub

    '------------------------------------------------------------------------------------
    ' redraw with emphasize/default
    '------------------------------------------------------------------------------------
    Sub Redraw(sDirective As String)
        ' NORMAL shows the cached state picture and ALTERNATE the UNKNOWN one; other directives do
        ' nothing. m_State is left unchanged, so after ALTERNATE a plain Redraw keeps that picture
        ' until the state changes.
        On Error GoTo L0
        GoTo L1
L0:     DealError(Err.Description & "  @  PresenceItem.Redraw3")
        Resume Next
L1:

        Select Case UCase(sDirective)
            Case "NORMAL"
                picState.Image = EntityPicture(EntityType, m_State, 0)

            Case "ALTERNATE"
                picState.Image = EntityPicture(EntityType, "UNKNOWN", 0)

        End Select

    End Sub

    '------------------------------------------------------------------------------------
    ' get current property value
    '------------------------------------------------------------------------------------
    Function [GetProperty](sPropertyName As String) As Object
        On Error GoTo L0
        GoTo L1
L0:     DealError(Err.Description & "  @  PresenceItem.GetProperty")
        Resume Next
L1:
        ' Names are matched case-insensitively; unknown names return an empty string rather than
        ' Nothing.
        Select Case UCase(sPropertyName)
            Case "PICTURE.WIDTH"
                GetProperty = picState.Width

            Case "SHORTNAME.WIDTH"
                GetProperty = txtShortName.Width

            Case Else
                GetProperty = ""

        End Select

    End Function

    '------------------------------------------------------------------------------------
    ' set property value
    '------------------------------------------------------------------------------------
    Sub [SetProperty](sPropertyName As String, oValue As Object)
        On Error GoTo L0
        GoTo L1
L0:     DealError(Err.Description & "  @  PresenceItem.SetProperty")
        Resume Next
L1:
        Select Case UCase(sPropertyName)
            ' oValue is late-bound. With a width of 32, the short name and the second line start
            ' at 42.
            Case "PICTURE.WIDTH"
                picState.Width = oValue
                txtShortName.Left = oValue + 10
                txtSecondLine.Left = oValue + 10

            Case "SHORTNAME.WIDTH"
                txtShortName.Width = oValue

                ' An empty short name lets the name take its place; otherwise the name starts 2 px
                ' past the short name's right edge. For example, a left of 42 and a width of 60
                ' put the name at 104.
                If (Len(txtShortName.Text) = 0) Then
                    txtName.Left = txtShortName.Left

                Else
                    txtName.Left = oValue + txtShortName.Left + 2

                End If

            Case Else

        End Select

    End Sub

    '------------------------------------------------------------------------------------
    ' mouse events
    '------------------------------------------------------------------------------------
    Private Sub Presence_MouseClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseClick, txtName.MouseClick, txtShortName.MouseClick, picDirection.MouseClick, picState.MouseClick, SecondLine.MouseClick, txtSecondLine.MouseClick, txtAvailability.MouseClick, txtMessage.MouseClick, picAvailability.MouseClick
        On Error GoTo L0
        GoTo L1
L0:     DealError(Err.Description & "  @  PresenceItem.Presence_MouseClick")
        Resume Next
L1:
        Dim AA As ToolStripItem

        ' Only the right button opens the menu.
        If (e.Button <> MouseButtons.Right) Then Exit Sub

        ' The previous menu is disposed before a new one is built, so only one exists at a time.
        If (m_Menu IsNot Nothing) Then m_Menu.Dispose()
        m_Menu = New ContextMenuStrip

        ' Actions are fetched for Entity, which is the peer when one is set. Each sub-packet
        ' becomes a menu item using its Text and Picture, with its Action string stored in Tag for
        ' m_Menu_ItemClicked.
        Dim xActions As dbPacket = gSession.CommonDevice.GetActions(Entity, EntityType)
        For Each Packet As dbPacket In xActions.SubPackets
            AA = m_Menu.Items.Add(Packet.Value("Text", Nothing), Resources.GetPicture(Packet.Value("Picture", Nothing)))

            AA.Tag = Packet.Value("Action", Nothing)
        Next

        ' Shown relative to the clicked control, 4 px right of and 8 px above the pointer.
        m_Menu.Show(sender, e.X + 4, e.Y - 8)

    End Sub

    ''' <summary>
    ''' Remembers the background from before hovering, so MouseLeave can restore it.
    ''' </summary>
    Private m_BackColor As Color = Color.Transparent

    Private Sub Presence_MouseEnter(sender As Object, e As System.EventArgs) Handles Me.MouseEnter, txtName.MouseEnter, txtShortName.MouseEnter, picDirection.MouseEnter, picState.MouseEnter, SecondLine.MouseEnter, txtSecondLine.MouseEnter, txtAvailability.MouseEnter, txtMessage.MouseEnter, picAvailability.MouseEnter
        On Error GoTo L0
        GoTo L1
L0:     DealError(Err.Description & "  @  PresenceItem.Presence_MouseEnter")
        Resume Next
L1:
        ' Mouse events from child controls also arrive here; saving only while not highlighted
        ' keeps the highlight colour from overwriting the saved colour when the pointer moves
        ' between children.
        If Me.BackColor <> Color.FromKnownColor(KnownColor.Highlight) Then
            m_BackColor = Me.BackColor

            If (Me.BackColor <> Color.FromKnownColor(KnownColor.Highlight)) Then Me.BackColor = Color.FromKnownColor(KnownColor.Highlight)
        End If
        SecondLine.BackColor = Me.BackColor

        Me.ForeColor = Color.FromKnownColor(KnownColor.HighlightText)

    End Sub

    Private Sub Presence_MouseLeave(sender As Object, e As System.EventArgs) Handles MyBase.MouseLeave, picDirection.MouseLeave, txtSecondLine.MouseLeave, txtAvailability.MouseLeave, txtMessage.MouseLeave, SecondLine.MouseLeave, txtShortName.MouseLeave, txtName.MouseLeave, picState.MouseLeave, picAvailability.MouseLeave
        On Error GoTo L0
        GoTo L1
L0:     DealError(Err.Description & "  @  PresenceItem.Presence_MouseLeave")
        Resume Next
L1:
        ' Restores the saved background, but SecondLine always goes back to white rather than to a
        ' saved colour.
        Me.BackColor = m_BackColor

        SecondLine.BackColor = Color.White
        Me.ForeColor = Color.FromKnownColor(KnownColor.ControlText)
    End Sub

    ''' <summary>
    ''' Only RINGING and HELD react. RINGING shows its picture at quarter 0 and UNKNOWN at quarter
    ''' 2, blinking once per four ticks. HELD alternates on every tick, blinking twice as fast. Any
    ''' other state leaves the picture alone.
    ''' </summary>
    Public Sub RingTimer_Tick(Quarter As Integer)
        On Error GoTo L0
        GoTo L1
L0:     DealError(Err.Description & "  @  PresenceItem.RingTimer_Tick")
        Resume Next
L1:
        If (m_State = "RINGING") Then

            Select Case Quarter
                Case 0
                    picState.Image = EntityPicture(EntityType, m_State, 0)

                Case 2
                    picState.Image = EntityPicture(EntityType, "UNKNOWN", 0)

            End Select

        ElseIf (m_State = "HELD") Then

            Select Case Quarter
                Case 0, 2
                    picState.Image = EntityPicture(EntityType, m_State, 0)

                Case 1, 3
                    picState.Image = EntityPicture(EntityType, "UNKNOWN", 0)

            End Select

        End If
    End Sub

    '------------------------------------------------------------------------------------
    Private Sub m_Menu_ItemClicked(sender As Object, e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles m_Menu.ItemClicked
        On Error GoTo L0
        GoTo L1
L0:     DealError(Err.Description & "  @  PresenceItem.m_Menu_ItemClicked")
        Resume Next
L1:
        ' The item's Tag holds the Action string set when the menu was built; it is raised with no
        ' values packet.
        RaiseEvent DoAction(e.ClickedItem.Tag, Nothing)

    End Sub

End Class
