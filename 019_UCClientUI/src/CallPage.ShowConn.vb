' Shows one telephony connection on the call page, or clears the page when there is none. Redraw
' picks the connection id: the id asked for, then the active id, then a search by state. It
' fetches that connection from the device and hands a clone to ShowConn(dbPacket), which fills
' labels, pictures and layout from the packet. ShowConn(String) only stores an id and calls
' Redraw. Both display routines first move to the UI thread, start or stop the one-second timer,
' and end by redrawing the call action buttons; every routine reports errors through DealError and
' resumes at the next statement.
Imports UCClient
Imports UCClient.Interfaces

Partial Public Class CallPage
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Device set by Initialize; Redraw and ShowConn read connections, ids and pictures from it, so
    ''' Initialize has to run before either of them.
    ''' </summary>
    Private WithEvents m_Device As IDeviceTelephony = Nothing
    Private m_CurrState As String = ""
    ''' <summary>
    ''' Id of the connection being shown; when it is empty, Redraw falls back to m_ActiveConnId and
    ''' then to a search by state.
    ''' </summary>
    Private m_CurrConnId As String = ""
    Private m_ActiveConnId As String = ""
    ''' <summary>
    ''' Set to True by both ShowConn and ShowNone, so hot keys are accepted whether or not a call is
    ''' shown.
    ''' </summary>
    Private m_AcceptHotKeys As Boolean = False

    Private m_Page As String = ""
    ''' <summary>
    ''' Capabilities packet from the device; Initialize replaces a Nothing result with an empty
    ''' dbPacket.
    ''' </summary>
    Private m_Caps As Object = New dbPacket
    ''' <summary>
    ''' Slot 0 stays empty; the constructor fills slots 1 to 8 with the eight action buttons.
    ''' </summary>
    Private calActions(8) As Button
    ''' <summary>
    ''' Ticks every second, but only between ShowConn (which enables it) and ShowNone (which
    ''' disables it).
    ''' </summary>
    Private WithEvents m_Timer As New Timer
    Private mrEvent As Object = New Object


    Public Sub New()
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Runs after InitializeComponent so that the controls to translate already exist.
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


    Public Sub Initialize(ByVal Device As IDeviceTelephony)
        ' With Resume Next, a failing step is reported and the following steps still run, so a
        ' missing branding image does not stop the timer setup or the first Redraw.
        On Error GoTo oops

        m_Device = Device
        m_Caps = m_Device.GetProperty("Capabilities")
        calActionDigits.Image = libBranding.GetBrandingImage("SendDigits16")
        calActionsHangup.Image = libBranding.GetBrandingImage("Hangup16")
        calActionActions.Image = libBranding.GetBrandingImage("Back16")

        ' After this, m_Caps is never Nothing, even if the device has no capabilities.
        If m_Caps Is Nothing Then m_Caps = New dbPacket

        Call RingTimer.AttachEvent(AddressOf RingTimer_Tick)

        m_Timer.Interval = 1000
        ' The timer stays off here; ShowConn switches it on once a connection is displayed.
        m_Timer.Enabled = False

        ' The duration label is shown only when there is no LCD panel.
        calDuration.Visible = (LCDPanel Is Nothing)

        Redraw()
        Exit Sub

oops:
        Call DealError(Err.Description & "  @  CallPage.Initialize")
        Resume Next
    End Sub


    Public Sub Redraw()
        On Error GoTo oops

        If Len(m_CurrConnId) = 0 Then m_CurrConnId = m_ActiveConnId


        If Len(m_CurrConnId) > 0 Then
            ' Called late-bound through CObj; only a valid connection is shown, and its clone goes
            ' to the dbPacket overload.
            m_CurrConn = CObj(m_Device).GetConnection(m_CurrConnId)
            If m_CurrConn IsNot Nothing AndAlso m_CurrConn.Valid() Then
                ShowConn(m_CurrConn.Clone(""))
                Exit Sub
            End If
        End If

        ' Search order when the stored id gives nothing: ringing, then dial-back, connected, held,
        ' then any state. With one held and one ringing call, the ringing one is shown.
        m_CurrConnId = m_Device.GetConnectionId("RINGING")
        If Len(m_CurrConnId) = 0 Then m_CurrConnId = m_Device.GetConnectionId("DIALBACK")
        If Len(m_CurrConnId) = 0 Then m_CurrConnId = m_Device.GetConnectionId("CONNECTED")
        If Len(m_CurrConnId) = 0 Then m_CurrConnId = m_Device.GetConnectionId("HELD")
        If Len(m_CurrConnId) = 0 Then m_CurrConnId = m_Device.GetConnectionId("*")

        If Len(m_CurrConnId) > 0 Then
            m_CurrConn = CObj(m_Device).GetConnection(m_CurrConnId)
            If m_CurrConn IsNot Nothing AndAlso m_CurrConn.Valid() Then
                ShowConn(m_CurrConn.Clone(""))
                Exit Sub
            End If
        End If

        ' Neither the stored id nor the state search gave a valid connection, so the page is
        ' cleared.
        ShowNone()
        Exit Sub

oops:
        Call DealError(Err.Description & "  @  CallPage.Redraw")
        Resume Next
    End Sub

    ''' <summary>
    ''' Shows a connection by id: stores it and lets Redraw fetch it, which ends in the dbPacket
    ''' overload or in ShowNone.
    ''' </summary>
    Public Sub ShowConn(ByVal sId As String)
        On Error GoTo oops

        m_CurrConnId = sId
        Redraw()
        Exit Sub

oops:
        Call DealError(Err.Description & "  @  CallPage.ShowConn")
        Resume Next
    End Sub

    Public Sub ShowConn(ByVal xConn As dbPacket)
        On Error GoTo oops

        Dim xData As dbPacket
        Dim xContact As dbPacket = New dbPacket
        Dim xOpposite As dbPacket
        Dim sName As String
        Dim sNotes As String = ""
        Dim sTel As String
        Dim nCallerTelLen As Integer
        Dim nCalledTelLen As Integer

        ' Invoke blocks until the UI thread has drawn the connection, whereas ShowNone queues
        ' itself with BeginInvoke.
        If InvokeRequired = True Then
            Dim d As New Delegate_ShowConn(AddressOf ShowConn)
            Invoke(d, xConn)
            Exit Sub
        End If

        If xConn Is Nothing Then
            ShowNone()
            Exit Sub
        End If

        m_AcceptHotKeys = True
        m_Timer.Enabled = True

again:
        ' A -PopDDI switch on the command line (any case) always shows the called party as the
        ' contact, as for an outbound call.
        If InStr(Command(), "-PopDDI", CompareMethod.Text) > 0 Then
            xContact = xConn.SubPacket("Call\CalledContact", False)
            xOpposite = xConn.SubPacket("Call\CallerContact", False)
            sTel = "CalledContact"
            calLocalLabel.Text = QT("Caller:", False, "", "")
        ElseIf xConn.Value("Direction", Nothing) = "I" Then
            xContact = xConn.SubPacket("Call\CallerContact", False)
            xOpposite = xConn.SubPacket("Call\CalledContact", False)
            calLocalLabel.Text = QT("Called:", False, "", "")
            sTel = "CallerContact"
        ElseIf xConn.Value("Direction", Nothing) = "O" Then
            xContact = xConn.SubPacket("Call\CalledContact", False)
            xOpposite = xConn.SubPacket("Call\CallerContact", False)
            sTel = "CalledContact"
            calLocalLabel.Text = QT("Caller:", False, "", "")
        Else
            ' With no known direction, it is guessed from number lengths and written into the
            ' packet, then the branches run again. Caller "0123456789" (10) and called "201" (3)
            ' gives "I"; caller "201" and called "0123456789" gives "O". The value written matches
            ' a branch, so the jump back happens once.
            nCallerTelLen = Len(xConn.Value("Call\CallerContact\Tel", Nothing))
            nCalledTelLen = Len(xConn.Value("Call\CalledContact\Tel", Nothing))
            If (nCallerTelLen = 0) Or (nCallerTelLen > nCalledTelLen) Then
                xConn.Value("Direction", Nothing) = "I"
                GoTo again
            Else
                xConn.Value("Direction", Nothing) = "O"
                GoTo again
            End If
        End If

        ' A call that is not external is labelled Internal whatever its direction.
        If Not IsTrue(xConn.Value("Call\External", Nothing)) Then
            calDirection.Text = QT("Internal", False, "", "")
        ElseIf xConn.Value("Direction", Nothing) = "O" Then
            calDirection.Text = QT("Outbound", False, "", "")
        Else
            calDirection.Text = QT("Inbound", False, "", "")
        End If
        calContactName.Tag = Nothing
        ' The recording icon needs both a recording file name on the call and the user's Recording
        ' UI setting.
        If Len(xConn.Value("Call\Filename", Nothing)) > 0 AndAlso
            IsTrue(xCombinedSettings.Value("User\Recording\UI", Nothing)) Then
            calRecordPic.Visible = True
        Else
            calRecordPic.Visible = False
        End If

        conState.Text = QT(Proper(CStr(xConn.Value("State", Nothing)), False), False, "", "")

        If xConn.Value("State", Nothing) = "DIALTONE" Then
            calContactName.Text = QT("Please dial", False, "", "") & " ..."
            calContactTel.Text = ""
        Else
            ' Uses DisplayTel, else Tel, else an empty string, and overwrites the party name
            ' stored in sTel above.
            sTel = xContact.Value("DisplayTel", xContact.Value("DisplayTel", xContact.Value("Tel", "")))
            sName = xContact.Value("DisplayName", xContact.Value("Name", QT("Unknown", False, "", "")))

            ' With the ShowTrunk branding flag, the trunk is appended in brackets, e.g. "201" with
            ' trunk "3" becomes "201 [3]".
            If IsTrue(libBranding.GetBrandingInteger("ShowTrunk", 0)) AndAlso Len(xConn.Value("Call\Trunk", Nothing)) <> 0 Then
                sTel &= " [" & xConn.Value("Call\Trunk", Nothing) & "]"
            End If

            calContactTel.Text = sTel
            calContactName.Text = sName
            calContactPic.Image = EntityPicture("Contact", xContact.Value("ClassType", "CK"), 0)
            calContactName.Tag = xContact
        End If

        ' Contacts of class CI, CU or CA count as internal and get no coordinates; any other class
        ' shows its location name, latitude and longitude, each with a default.
        Select Case UCase(xContact.Value("ClassType", Nothing))
            Case "CI", "CU", "CA"
                setCallLocation(QT("Internal call", False, "", ""), 0, 0)
            Case Else
                setCallLocation(xContact.Value("Location\DisplayName", QT("(Unknown)", False, "", "")), _
                                        xContact.Value("Location\Area\Latitude", 0), _
                                        xContact.Value("Location\Area\Longitude", 0))
        End Select
        ' The other party is shown as number then name, trimmed so a missing number leaves no
        ' leading gap.
        calLocal.Text = Trim(xOpposite.Value("DisplayTel", xOpposite.Value("Tel", Nothing)) & "  " & _
            xOpposite.Value("DisplayName", xOpposite.Value("Name", QT("Unknown", False, "", ""))))

        ' A contact with a photo gets an 80x80 framed picture; otherwise a 32x32 state icon named
        ' after the state plus "32" is used. Positions are mirrored for right-to-left layouts.
        If xContact.HasValue("Photo") Then
            Select Case gTranslate.RightToLeft
                Case Is <> RightToLeft.No
                    pnlPicture.Location = New Point(pnlCall.Width - pnlPicture.Width - 9, 68)
                    pnlInfo.Location = New Point(pnlInfo.Left, 60)
                Case Else
                    pnlPicture.Location = New Point(9, 68)
                    pnlInfo.Location = New Point(102, 60)
            End Select
            pnlPicture.BorderStyle = BorderStyle.FixedSingle
            pnlPicture.BackColor = Color.White
            calPicture.Size = New Size(80, 80)
            calPicture.Image = m_Device.GetPicture("Photo", CStr(xContact.Value("Photo", Nothing)))

        Else
            Select Case gTranslate.RightToLeft
                Case Is <> RightToLeft.No
                    pnlPicture.Location = New Point(pnlCall.Width - pnlPicture.Width - 2, 60)
                    pnlInfo.Width = pnlPicture.Left - pnlInfo.Left - 2
                Case Else
                    pnlPicture.Location = New Point(2, 60)
                    pnlInfo.Location = New Point(45, 60)
            End Select

            pnlPicture.BorderStyle = BorderStyle.None
            pnlPicture.BackColor = pnlCall.BackColor
            calPicture.Size = New Size(32, 32)
            If xConn IsNot Nothing Then
                calPicture.Image = libBranding.GetBrandingImage(Proper(CStr(xConn.Value("State", Nothing)), False) & "32")
            End If

        End If

        ' With no time-zone difference, the time row shows the codec if there is one, and its Tag
        ' "CODEC" marks that mode; otherwise the row shows local time with an empty Tag.
        If xContact Is Nothing OrElse xContact.Value("Location\TimeZone\Difference", 0) = 0 Then
            If Len(xConn.Value("Codec", Nothing)) > 0 Then
                calTimeLabel.Text = QT("Codec:", False, "", "")
                calTime.Text = xConn.Value("Codec", Nothing)
                calTime.Tag = "CODEC"
                calTime.Visible = True
                calTimeLabel.Visible = True
            Else
                calTime.Visible = False
                calTimeLabel.Visible = False
            End If
        Else

            calTime.Visible = True
            calTimeLabel.Visible = True
            calTimeLabel.Text = QT("Local time:", False, "", "")
            calTime.Tag = ""
        End If

        If xContact Is Nothing OrElse Len(xContact.Value("Web", Nothing)) = 0 Then
            calWeb.Visible = False
            calWebLabel.Visible = False
        Else
            calWeb.Visible = True
            calWebLabel.Visible = True
            calWeb.Text = CStr(xContact.Value("Web", Nothing))
        End If

        If xContact Is Nothing OrElse Len(xContact.Value("ContactType", Nothing)) = 0 Then
            calType.Visible = False
            calTypeLabel.Visible = False
        Else
            calType.Visible = True
            calTypeLabel.Visible = True
            calType.Text = CStr(xContact.Value("ContactType", Nothing))
        End If

        ' The contact's own notes win; if they are empty, the first non-empty notes from the
        ' contact's Data entries are used.
        sNotes = xContact.Value("Notes", Nothing)
        ' if no notes then take the notes of the contact's data entries
        For Each xData In xContact.SubPacket("Data", False).SubPackets
            If Len(sNotes) = 0 Then sNotes = xData.Value("Notes", Nothing)
        Next
        calNotes.Text = IIf(Len(sNotes) > 0, QT("Notes:", False, "", "") & " " & sNotes, "")

        ' Calls the tick handler directly so the timer-driven fields are filled at once rather
        ' than a second later.
        m_Timer_Tick(Nothing, Nothing)

        pnlPicture.Visible = True

        Select Case gTranslate.RightToLeft
            Case Is <> RightToLeft.No
                ' In right-to-left layouts pnlInfo stops 2 pixels short of the picture. Otherwise it
                ' stops 2 pixels short of the action panel.
                pnlInfo.Size = New Size(pnlPicture.Left - pnlInfo.Left - 2, 100)
            Case Else
                pnlInfo.Size = New Size(calActionsPanel.Left - pnlInfo.Left - 2, 100)
        End Select
        pnlInfo.BringToFront()

        ' Kept for other members; ShowNone sets it back to Nothing.
        m_CurrContact = xContact

        ' The action buttons are rebuilt from the connection's Actions sub-packet.
        RedrawCallActions(xConn.SubPacket("Actions", True))

        pnlCall.Visible = True
        pnlCall.BringToFront()

        Exit Sub

oops:
        Call DealError(Err.Description & "  @  CallPage.ShowConn2")
        Resume Next
    End Sub

    Public Sub ShowNone()
        On Error GoTo oops

        ' BeginInvoke only queues the call, so a caller on another thread returns before the page
        ' is cleared.
        If Me.InvokeRequired = True Then
            BeginInvoke(New Delegate_ShowNone(AddressOf ShowNone))
            Exit Sub
        End If

        m_AcceptHotKeys = True
        m_Timer.Enabled = False

        calContactName.Text = QT("(No call)", False, "", "")
        calContactTel.Text = ""

        Select Case gTranslate.RightToLeft
            Case Is <> RightToLeft.No
                pnlInfo.Location = New Point(calActionsPanel.Right + 1, 60)
                pnlInfo.Size = New Size(Width - pnlInfo.Left - 2, 100)
            Case Else
                pnlInfo.Location = New Point(3, 60)
                pnlInfo.Size = New Size(calActionsPanel.Left - pnlInfo.Left - 2, 100)
        End Select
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

        ' Drops the current connection and contact so that no stale call data outlives the cleared
        ' page.
        m_CurrConn = Nothing
        m_CurrContact = Nothing

        pnlPicture.Visible = False
        pnlDial.Visible = False

        m_Page = ""

        If LCDPanel IsNot Nothing Then LCDPanel.SetState("", 0)

        ' An empty packet leaves no call actions; the main menu is then requested through
        ' RaiseAction.
        RedrawCallActions(New dbPacket)
        RaiseAction("menu(MainMenu)", Nothing)

        Exit Sub

oops:
        Call DealError(Err.Description & "  @  basInterface.ShowNone")
        Resume Next
    End Sub

End Class
