' Shows one telephony connection on a user control: it picks which call to display, then fills
' labels, pictures and action buttons from that call's data packet. Initialize must run first to
' bind the device and read its capabilities, and it ends by calling Redraw. Redraw and
' ShowConn(String) resolve a connection id and pass the Clone of its packet to ShowConn(dbPacket),
' which moves to the UI thread and lays out the page. Each method reports errors through DealError
' tagged with its name, then resumes at the next statement, so one failing step does not stop the
' rest of the update.
Imports UCClient.Interfaces
Imports UCClient

Partial Public Class CallPage2
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Set only by Initialize; Redraw casts it to UCClient.Device and the picture code casts it to
    ''' IComponent, so the device passed in must support both.
    ''' </summary>
    Private Shadows WithEvents m_Device As IDeviceTelephony = Nothing
    Private m_CurrState As String = ""
    ''' <summary>
    ''' Id of the call on display; Redraw overwrites it with a state-based pick when it does not
    ''' resolve to a valid connection.
    ''' </summary>
    Private m_CurrConnId As String = ""
    ''' <summary>
    ''' Fallback id that Redraw uses only while m_CurrConnId is empty.
    ''' </summary>
    Private m_ActiveConnId As String = ""
    Private m_AcceptHotKeys As Boolean = False
    Private m_Page As String = ""
    ''' <summary>
    ''' Replaced in Initialize by the device's Capabilities property, or by an empty packet when
    ''' that property is Nothing.
    ''' </summary>
    Private m_Caps As Object = New dbPacket
    ''' <summary>
    ''' Bounds are 0 to 8; the constructor fills slots 1 to 8 only, so each index matches its
    ''' button's number and slot 0 stays empty.
    ''' </summary>
    Dim calActions(8) As Button
    Private WithEvents m_Timer As New Timer
    Private mrEvent As New Object

    Public Sub New()
        InitializeComponent()
        UCClientUi.Translate(Me)
        calActions(1) = calAction1
        calActions(2) = calAction2
        calActions(3) = calAction3
        calActions(4) = calAction4
        calActions(5) = calAction5
        calActions(6) = calAction6
        calActions(7) = calAction7
        calActions(8) = calAction8
    End Sub

    Public Overloads Sub Initialize(ByVal Device As IDeviceTelephony)
        On Error GoTo vbErr

        Me.m_Device = Device
        Me.m_Caps = CType(Me.m_Device, UCClient.Interfaces.IComponent).GetProperty("Capabilities")
        If Me.m_Caps Is Nothing Then Me.m_Caps = New dbPacket

        Call RingTimer.AttachEvent(AddressOf RingTimer_Tick)

        ' Ticks every 1000 ms, but stays off until ShowConn(dbPacket) has a connection to display.
        Me.m_Timer.Interval = 1000
        Me.m_Timer.Enabled = False
        ' The duration label is shown only when there is no LCDPanel.
        Me.calDuration.Visible = (Me.LCDPanel Is Nothing)
        Me.Redraw()
        Exit Sub
vbErr:
        Call DealError(Err.Description & "  @  CallPage2.Initialize")
        Resume Next
    End Sub

    Public Overloads Sub Redraw()
        On Error GoTo vbErr

        ' An empty current id falls back to the active id, and the state search below runs only if
        ' neither gives a valid connection.
        If Len(Me.m_CurrConnId) = 0 Then Me.m_CurrConnId = Me.m_ActiveConnId
        If Len(Me.m_CurrConnId) > 0 Then
            Me.m_CurrConn = CType(Me.m_Device, UCClient.Device).GetConnection(Me.m_CurrConnId)
            If Not Me.m_CurrConn Is Nothing AndAlso Me.m_CurrConn.Valid Then
                Call ShowConn(Me.m_CurrConn.Clone)
                Exit Sub
            End If
        End If

        ' Search order gives a ringing call priority, then dial-back, connected and held calls,
        ' and finally any connection ("*").
        Me.m_CurrConnId = Me.m_Device.GetConnectionId("RINGING")
        If Len(Me.m_CurrConnId) = 0 Then Me.m_CurrConnId = Me.m_Device.GetConnectionId("DIALBACK")
        If Len(Me.m_CurrConnId) = 0 Then Me.m_CurrConnId = Me.m_Device.GetConnectionId("CONNECTED")
        If Len(Me.m_CurrConnId) = 0 Then Me.m_CurrConnId = Me.m_Device.GetConnectionId("HELD")
        If Len(Me.m_CurrConnId) = 0 Then Me.m_CurrConnId = Me.m_Device.GetConnectionId("*")
        If Len(Me.m_CurrConnId) > 0 Then
            Me.m_CurrConn = CType(Me.m_Device, UCClient.Device).GetConnection(Me.m_CurrConnId)
            If Not Me.m_CurrConn Is Nothing AndAlso Me.m_CurrConn.Valid Then
                Call ShowConn(Me.m_CurrConn.Clone)
                Exit Sub
            End If
        End If

        ' Reached only when no id matched a valid connection.
        Call ShowNone()
        Exit Sub
vbErr:
        Call DealError(Err.Description & "  @  CallPage2.Redraw")
        Resume Next
    End Sub

    Public Overloads Sub ShowConn(ByVal sId As String)
        On Error GoTo vbErr

        ' An id that does not resolve is not kept: Redraw falls through to the state search and
        ' may display a different call.
        Me.m_CurrConnId = sId
        Me.Redraw()
        Exit Sub
vbErr:
        Call DealError(Err.Description & "  @  CallPage2.ShowConn")
        Resume Next
    End Sub

    Public Overloads Sub ShowConn(ByVal xConn As dbPacket)
        On Error GoTo vbErr

        ' Controls may be touched only on their owning thread, so a call from another thread is
        ' re-sent through Invoke and this call returns.
        If Me.InvokeRequired Then
            Dim d As New Delegate_ShowConn(AddressOf ShowConn)
            Me.Invoke(d, New Object() {xConn})
            Exit Sub
        End If

        Dim call_contact As New dbPacket
        Dim contact_name As String = ""
        Dim contact As dbPacket
        Dim contact_received As dbPacket
        Dim sTel As String
        Dim sName As String
        Dim sNotes As String

        If xConn Is Nothing Then
            Call ShowNone()
            Exit Sub
        End If

        ' Hot keys and the one-second refresh are active only while a connection is on display.
        Me.m_AcceptHotKeys = True
        Me.m_Timer.Enabled = True

        ' The -PopDDI command-line switch always takes the outbound branch, so the called party is
        ' shown; the Direction value itself is left unchanged.
        If InStr(Command(), "-PopDDI", CompareMethod.Text) > 0 Then GoTo DirectionOut
        If xConn.Value("Direction") = "I" Then
DirectionIn:
            contact = xConn.SubPacket("Call\CallerContact")
            contact_received = xConn.SubPacket("Call\CalledContact")
            Me.calLocalLabel.Text = QT("Called:")
            contact_name = "CallerContact"
        ElseIf xConn.Value("Direction") = "O" Then
DirectionOut:
            contact = xConn.SubPacket("Call\CalledContact")
            contact_received = xConn.SubPacket("Call\CallerContact")
            contact_name = "CalledContact"
            Me.calLocalLabel.Text = QT("Caller:")
        Else
            ' Guesses the direction from number lengths: caller "0123456789" (10) against called
            ' "201" (3) gives inbound; caller "200" against called "0123456" gives outbound; an
            ' empty caller number always gives inbound.
            Dim ct As Integer = Len(xConn.Value("Call\CallerContact\Tel"))
            Dim cd As Integer = Len(xConn.Value("Call\CalledContact\Tel"))
            If ct = 0 Or ct > cd Then
                xConn.Value("Direction") = "I"
                GoTo DirectionIn
            Else
                xConn.Value("Direction") = "O"
                GoTo DirectionOut
            End If
        End If

        ' Non-external calls read Internal whatever their direction; only external calls are
        ' labelled by Direction.
        If Not IsTrue(xConn.Value("Call\External")) Then
            Me.calDirection.Text = QT("Internal")
        ElseIf xConn.Value("Direction") = "O" Then
            Me.calDirection.Text = QT("Outbound")
        Else
            Me.calDirection.Text = QT("Inbound")
        End If

        Me.calContactName.Tag = Nothing
        ' The record icon needs both a recording file on the call and the user's Recording UI
        ' setting.
        If Len(xConn.Value("Call\Filename")) > 0 AndAlso IsTrue(xCombinedSettings.Value("User\Recording\UI")) Then
            Me.calRecordPic.Visible = True
        Else
            Me.calRecordPic.Visible = False
        End If


        Me.conState.Text = QT(Proper(xConn.Value("State")))

        If xConn.Value("State") = "DIALTONE" Then
            calContactName.Text = QT("Please dial") & " ..."
            calContactTel.Text = ""
        Else
            ' Number falls back from DisplayTel to Tel; name falls back from DisplayName to Name,
            ' then to the translated "Unknown".
            sTel = contact.Value("DisplayTel", contact.Value("DisplayTel", contact.Value("Tel", "")))
            sName = contact.Value("DisplayName", contact.Value("Name", QT("Unknown")))

            ' With the ShowTrunk branding flag set, number "200" on trunk "T1" displays as "200
            ' [T1]".
            If IsTrue(libBranding.GetBrandingInteger("ShowTrunk", Nothing)) AndAlso Len(xConn.Value("Call\Trunk")) <> 0 Then
                sTel &= " [" & xConn.Value("Call\Trunk") & "]"
            End If

            calContactTel.Text = sTel
            calContactName.Text = sName
            calContactPic.Image = EntityPicture("Contact", contact.Value("ClassType", "CK"))
            calContactName.Tag = contact
        End If

        ' Class types CI, CU and CA are shown as internal with coordinates 0,0; any other type
        ' uses the contact's location name and coordinates.
        Select Case UCase(contact.Value("ClassType", Nothing))
            Case "CI", "CU", "CA" ' internal call
                Call Me.setCallLocation(QT("Internal call"), 0, 0)
            Case Else
                Call Me.setCallLocation(contact.Value("Location\DisplayName", QT("(Unknown)")), contact.Value("Location\Area\Latitude", 0), contact.Value("Location\Area\Longitude", 0))
        End Select

        ' Shows the other party of the call, number then name, separated by two spaces and
        ' trimmed.
        Me.calLocal.Text = Trim(contact_received.Value("DisplayTel", contact_received.Value("Tel", Nothing)) & "  " & contact_received.Value("DisplayName", contact_received.Value("Name", QT("Unknown"))))

        ' With a photo the picture panel gets a border and an 80x80 image; in right-to-left
        ' layouts it is anchored to the right edge of pnlCall.
        If contact.HasValue("Photo") Then
            If gTranslate.RightToLeft <> False Then
                Me.pnlPicture.Location = New Point(pnlCall.Width - pnlPicture.Width - 9, 68)
                Me.pnlInfo.Location = New Point(pnlInfo.Left, 60)
            Else
                Me.pnlPicture.Location = New Point(9, 68)
                Me.pnlInfo.Location = New Point(102, 60)
            End If
            Me.pnlPicture.BorderStyle = BorderStyle.FixedSingle
            Me.pnlPicture.BackColor = Color.White
            Me.calPicture.Size = New Size(80, 80)
            Me.calPicture.Image = CType(Me.m_Device, UCClient.Interfaces.IComponent).GetPicture("Photo", contact.Value("Photo", Nothing))

        Else
            If gTranslate.RightToLeft <> False Then
                Me.pnlPicture.Location = New Point(pnlCall.Width - pnlPicture.Width - 2, 60)
                pnlInfo.Width = pnlPicture.Left - pnlInfo.Left - 2
            Else
                Me.pnlPicture.Location = New Point(2, 60)
                pnlInfo.Location = New Point(45, 60)
            End If
            Me.pnlPicture.BorderStyle = BorderStyle.None
            Me.pnlPicture.BackColor = Me.pnlCall.BackColor
            Me.calPicture.Size = New Size(32, 32)
            ' Without a photo a 32x32 branding image is used, named from the Proper form of the
            ' state followed by "32".
            If Not xConn Is Nothing Then Me.calPicture.Image = libBranding.GetBrandingImage(Proper(xConn.Value("State")) & "32")
        End If

        ' A zero time-zone difference means there is no local time to show, so the slot shows the
        ' codec instead; the Tag records which one calTime holds.
        If contact Is Nothing OrElse contact.Value("Location\TimeZone\Difference", 0) = 0 Then
            If Len(xConn.Value("Codec")) > 0 Then
                Me.calTimeLabel.Text = QT("Codec:")
                Me.calTime.Text = xConn.Value("Codec")
                Me.calTime.Tag = "CODEC"
                Me.calTime.Visible = True
                Me.calTimeLabel.Visible = True
            Else
                Me.calTime.Visible = False
                Me.calTimeLabel.Visible = False
            End If
        Else
            Me.calTime.Visible = True
            Me.calTimeLabel.Visible = True
            Me.calTimeLabel.Text = QT("Local time:")
            Me.calTime.Tag = ""
        End If

        If contact Is Nothing OrElse Len(contact.Value("Web")) = 0 Then
            Me.calWeb.Visible = False
            Me.calWebLabel.Visible = False
        Else
            Me.calWeb.Visible = True
            Me.calWebLabel.Visible = True
            Me.calWeb.Text = contact.Value("Web", Nothing)
        End If

        If contact Is Nothing OrElse Len(contact.Value("ContactType")) = 0 Then
            Me.calType.Visible = False
            Me.calTypeLabel.Visible = False
        Else
            Me.calType.Visible = True
            Me.calTypeLabel.Visible = True
            Me.calType.Text = contact.Value("ContactType", Nothing)
        End If

        sNotes = contact.Value("Notes", Nothing)
        ' The contact's own Notes come first; otherwise the first non-empty Notes among the Data
        ' sub-packets is used, because later ones are skipped once sNotes is set.
        For Each sub_packet As dbPacket In contact.SubPacket("Data").SubPackets
            If Len(sNotes) = 0 Then sNotes = sub_packet.Value("Notes")
        Next

        Me.calNotes.Text = IIf(Len(sNotes) > 0, QT("Notes:") & " " & sNotes, "")

        ' Runs the tick handler at once, so the page does not wait up to one second for the first
        ' timed refresh.
        m_Timer_Tick(Nothing, Nothing)

        Me.pnlPicture.Visible = True
        ' pnlInfo extends to the picture panel in right-to-left layouts and to the actions panel
        ' otherwise, with a fixed height of 100.
        If gTranslate.RightToLeft <> False Then
            Me.pnlInfo.Size = New Size(Me.pnlPicture.Left - pnlInfo.Left - 2, 100)
        Else
            Me.pnlInfo.Size = New Size(Me.calActionsPanel.Left - pnlInfo.Left - 2, 100)
        End If
        Me.pnlInfo.BringToFront()

        Me.m_CurrContact = contact
        ' Buttons are rebuilt from the connection's Actions sub-packet after the contact is
        ' stored.
        RedrawCallActions(xConn.SubPacket("Actions", True))

        pnlCall.Visible = True
        pnlCall.BringToFront()
        Me.pnlMain.Visible = True
        Me.pnlMain.BringToFront()
        Exit Sub
vbErr:
        ' Labelled ShowConn2 so that logged errors can be told apart from those of the string
        ' overload.
        Call DealError(Err.Description & "  @  CallPage2.ShowConn2")
        Resume Next
    End Sub

End Class
