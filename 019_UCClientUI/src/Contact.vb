' Shows one contact packet as a header with name, number, picture, location, the contact's local
' time, notes or greeting, and below it either up to eight data item controls or a panel for
' creating the contact that lists similar numbers. A second tab lists the call history for the
' contact's number. Initialize must run first to set the device and the display type; ShowContact
' then rewrites history and address book packets into the display fields and caches a clone in
' m_CurrContact, which the clock, search, create, history and button code all read. Searches and
' history queries run on the thread pool and return to the UI thread through BeginInvoke. Links go
' out through the OpenUrl event, and OpenWeb opens the link itself only when no handler sets
' bDone.
Imports UCClient
Imports UCClientUi.Common


Public Class Contact

    ''' <summary>
    ''' Raised for links from the location label and re-raised for links from the data items; a
    ''' handler sets bDone to True to stop OpenWeb starting the URL itself.
    ''' </summary>
    Public Event OpenUrl(ByVal sWeb As String, ByRef bDone As Boolean)
    ''' <summary>
    ''' Read on every ShowContact call to show pnlLocation and to decide whether pnlData ends at the
    ''' location panel or at the bottom of the control.
    ''' </summary>
    Public ShowLocation As Boolean = True
    Public ShowHistory As Boolean = False


    ''' <summary>
    ''' Set by Initialize and used to fetch the photo and to run CreateContact.
    ''' </summary>
    Private m_Device As UCClient.Interfaces.IDeviceContacts
    ''' <summary>
    ''' Ticks every second while the shown contact has a non-zero time zone difference, keeping
    ''' calTime current.
    ''' </summary>
    Private WithEvents m_Timer As New Timer
    ''' <summary>
    ''' Clone of the contact last shown, or Nothing in the empty state; its OuterXml is compared so
    ''' that showing the same packet again does nothing.
    ''' </summary>
    Private m_CurrContact As dbPacket = Nothing
    ''' <summary>
    ''' Hours added to the local clock to give the contact's time.
    ''' </summary>
    Private m_TimeDiff As Integer
    Private m_LocationFont As Font

    ''' <summary>
    ''' Eight slots, indexes 0 to 7, bound to the designer controls in New; ShowData fills them from
    ''' slot 0 and hides the rest.
    ''' </summary>
    Private m_ctlData(7) As ctlDataItem
    ''' <summary>
    ''' 1 is the data tab and 2 is the call history tab; the tab hover code restores the highlight
    ''' from this value.
    ''' </summary>
    Private m_TabSelected As Integer = 1
    ''' <summary>
    ''' Either "LOCAL" or "CONTACT", set by Initialize; it changes the header layout, the direction
    ''' icon and SuggestedHeight.
    ''' </summary>
    Private m_Type As String = "CONTACT"

    Private m_TopDate As New Date(1999, 1, 1)

    ''' <summary>
    ''' Any type other than "LOCAL", compared case-insensitively, gets the branded background. The
    ''' method ends by showing the empty state, so the control is blank until ShowContact gets a
    ''' valid packet.
    ''' </summary>
    Public Sub Initialize(ByVal _Device As UCClient.Interfaces.IDevice, ByVal _Type As String)
        ' Every handler here uses this pattern: an error jumps to L0, is reported with the method
        ' tag, and Resume Next carries on with the next statement, so one failing step does not
        ' stop the rest of the method.
        On Error GoTo L0 : Dim sMod As String = "Contact.Initialize"
GoTo L1
L0:     DealError(Err.Description & "  @  " & sMod) : Resume Next
L1:

        m_Device = _Device

        Select Case UCase(_Type)
            Case "LOCAL"
                m_Type = "LOCAL"
                calContact.BackgroundImage = Nothing
                lblShadow.Image = Nothing
                calContact.BackColor = Color.FromArgb(255, 240, 240, 255)

            Case Else
                m_Type = "CONTACT"
                calContact.BackgroundImage = libBranding.GetBrandingImage("ContactBG")
                lblShadow.Image = libBranding.GetBrandingImage("PanelBack")

        End Select
        Translate()


        ' The tabs stay hidden until a CE or CK contact is shown, and lTab2 is placed directly
        ' after lTab1.
        pnlTabs.Visible = False
        lTab2.Left = lTab1.Right
        TabSelect(1)

        pnlTabs.BackgroundImage = Resources.GetPicture("PresenceBG")
        ShowContact(Nothing)

    End Sub
    Public Sub Translate()
        On Error GoTo L0 : Dim sMod As String = "Contact.Translate"
GoTo L1
L0:     DealError(Err.Description & "  @  " & sMod) : Resume Next
L1:

        UCClientUi.Translate(Me)

    End Sub

    ''' <summary>
    ''' Rewrites the packet into the display fields, caches a clone of it, then lays out the header,
    ''' the clock, the data items or the create panel, the greeting and the notes. Passing Nothing
    ''' or an invalid packet shows the empty panel.
    ''' </summary>
    Public Sub ShowContact(ByVal xCont As dbPacket)
        On Error GoTo L0 : Dim sMod As String = "Contact.ShowContact"
GoTo L1
L0:     DealError(Err.Description & "  @  " & sMod) : Resume Next
L1:

        ' Each new contact opens on the data tab.
        TabSelect(1)

        pnlLocation.Visible = ShowLocation
        pnlData.Height = IIf(ShowLocation, pnlLocation.Top, Me.Height) - pnlData.Top

        ' Empty state: the clock stops, the cache is cleared and every data item is hidden.
        If xCont Is Nothing OrElse (xCont.Valid = False) Then
            m_Timer.Enabled = False
            m_CurrContact = Nothing
            pnlNone.Visible = True
            pnlShow.Visible = False

            ShowData(Nothing)
            Exit Sub
        End If


        ' The tabs are reset to hidden here and shown again further down only for CE and CK
        ' contacts.
        pnlTabs.Visible = False
        pnlData.Top = pnlTabs.Top
        pnlData.Height = Me.Height - pnlData.Top

        ' History packets carry Dial* fields, the names RedrawGrid writes on each call row; they
        ' are copied into DisplayName, DisplayTel, Tel and ClassType. These writes go into the
        ' caller's packet, not into a copy.
        If IsTrue(xCont.Value("FromHistory")) Then
            xCont.Value("DisplayName") = xCont.Value("Data\DisplayName", xCont.Value("DialName"))
            xCont.Value("DisplayTel") = xCont.Value("DialTel")
            xCont.Value("Tel") = xCont.Value("DialTel")
            xCont.Value("ClassType") = xCont.Value("DialClassType")

            ' For example, AccountId "3" gives the path Data\Device3, which gets a device type and
            ' the foreign id when DialForeignId is not empty.
            Dim sDev As String = "Device" & xCont.Value("AccountId")
            If Len(xCont.Value("DialForeignId")) > 0 Then
                xCont.Value("Data\" & sDev & "\DeviceType") = "devUC.Device"
                xCont.Value("Data\" & sDev & "\Id") = xCont.Value("DialForeignId")
            End If
            Dim xVals As dbPacket
            ' The first Data sub-packet that has a Photo supplies the contact photo.
            For Each xVals In xCont.SubPacket("Data").SubPackets
                If xVals.HasValue("Photo") Then
                    xCont.Value("Photo") = xVals.Value("Photo")
                    Exit For
                End If
            Next

        ElseIf IsTrue(xCont.Value("FromAB")) Then
            xCont.Value("DisplayName") = xCont.Value("Data\#1\DisplayName")
            xCont.Value("DisplayTel") = xCont.Value("Data\#1\Dial1")
            xCont.Value("Tel") = xCont.Value("Data\#1\Dial1")
            xCont.Value("ClassType") = "CE"
            xCont.Value("Photo") = xCont.Value("Data\#1\DeviceId") & ":" & xCont.Value("Data\#1\Photo")

            ' Adds a ShowAction whose action string the data item later hands to DeviceAction,
            ' plus an icon path for the account.
            xCont.Value("Data\#1\Actions\ShowAction\Text") = xCont.Value("Data\#1\DeviceName")
            xCont.Value("Data\#1\Actions\ShowAction\Action") = "DeviceAction(DeviceId=" & xCont.Value("Data\#1\DeviceId") & ",Action=ShowContact,ContactId=" & xCont.Value("Data\#1\Id") & ")"
            xCont.Value("Data\#1\Icon") = "\Accounts\" & xCont.Value("Data\#1\DeviceId") & "\Icon16"

        End If



        ' The comparison runs after the rewrite above, so a packet that is shown again and ends up
        ' with the same XML leaves the current display untouched.
        If Not (m_CurrContact Is Nothing) Then
            If m_CurrContact.OuterXml = xCont.OuterXml Then Exit Sub
        End If


        pnlNone.Visible = False
        pnlShow.Visible = True


        ' Cloned so that later changes the caller makes to its packet do not alter what is
        ' displayed or what the buttons act on.
        m_CurrContact = xCont.Clone("")

        ' The clock stays stopped unless the time zone check below enables it.
        m_Timer.Interval = 1000
        m_Timer.Enabled = False

        ' The name falls back from DisplayName to Name and then to the translated "Unknown".
        calContactName.Text = m_CurrContact.Value("DisplayName", m_CurrContact.Value("Name", UCClientUi.QT("Unknown", False, "", "")))



        calContactTel.Text = m_CurrContact.Value("DisplayTel", m_CurrContact.Value("DisplayTel", m_CurrContact.Value("Tel", "")))

        calContactPic.Image = UCClientUi.EntityPicture("Contact", m_CurrContact.Value("ClassType", "CK"), 0)

        ' Class types CI, CU and CA count as internal calls. They get coordinates 0,0, so the
        ' location label is not a link.
        Select Case UCase(m_CurrContact.Value("ClassType"))
            Case "CI", "CU", "CA"
                setCallLocation(UCClientUi.QT("Internal call", False, "", ""), 0, 0)
            Case Else
                setCallLocation(m_CurrContact.Value("Location\DisplayName", UCClientUi.QT("(Unknown)", False, "", "")), m_CurrContact.Value("Location\Area\Latitude", 0), m_CurrContact.Value("Location\Area\Longitude", 0))
        End Select

        ' With a photo, the name and number labels end at the left edge of the picture panel.
        If m_CurrContact.HasValue("Photo") Then
            calPicture.Image = m_Device.GetPicture("Photo", m_CurrContact.Value("Photo"))
            pnlPicture.Visible = True

            calContactName.Width = pnlPicture.Left - calContactName.Left
            calContactTel.Width = pnlPicture.Left - calContactTel.Left
        Else
            pnlPicture.Visible = False

            calContactName.Width = pnlPicture.Left - calContact.Left
            calContactTel.Width = pnlPicture.Left - calContact.Left
        End If

        ' A difference of 0 hides the clock. Otherwise one tick runs at once so that the time
        ' shows without waiting a second.
        If m_CurrContact Is Nothing OrElse (m_CurrContact.Value("Location\TimeZone\Difference", 0) = 0) Then
            calTime.Visible = False
            calTimeLabel.Visible = False
        Else
            calTime.Visible = True
            calTimeLabel.Visible = True
            m_TimeDiff = m_CurrContact.Value("Location\TimeZone\Difference", 0)
            m_Timer.Enabled = True
            m_Timer_Tick(Nothing, Nothing)
        End If
        m_TimeDiff = m_CurrContact.Value("Location\TimeZone\Difference", 0)


        Dim xData As dbPacket = m_CurrContact.SubPacket("Data")


        ' ClassType is copied into Data so that ShowData can pass it on to each data item.
        xData.Value("ClassType") = UCase(m_CurrContact.Value("ClassType"))
        ' For CE and CK contacts, a Data packet with a Count above 1 shows the data items.
        ' Otherwise the create panel opens and searches for numbers close to Tel. The tabs are
        ' then shown and the data panel and history grid are placed below them.
        Select Case UCase(m_CurrContact.Value("ClassType", "CK"))
            Case "CE", "CK"
                If xData.Count > 1 Then
                    pnlCreate.Visible = False
                    pnlTabArea.Visible = True
                    ShowData(xData)
                Else
                    pnlCreate.Visible = True
                    pnlTabArea.Visible = False
                    SearchSimilar(m_CurrContact.Value("Tel", ""))
                End If

                pnlTabs.Visible = True
                pnlData.Top = pnlTabs.Bottom
                pnlData.Height = Me.Height - pnlData.Top

                grdCalls.Top = pnlTabs.Bottom
                grdCalls.Height = Me.Height - grdCalls.Top

                ' This handler has an empty body.
                tabs_SelectedIndexChanged(Nothing, Nothing)

            Case Else
                pnlCreate.Visible = False
                pnlTabArea.Visible = True
                ShowData(xData)

        End Select


        ' Local type: a packet whose name starts with "CALLER" gets the outgoing icon and any
        ' other name gets the incoming one. A greeting below replaces this icon.
        If m_Type = "LOCAL" Then
            calContactPic.Image = IIf(UCase(Mid(xCont.Name, 1, 6)) = "CALLER", Resources.GetPicture("DirectionOut"), Resources.GetPicture("DirectionIn"))
        End If

        ' Notes and greeting come from the top level of the packet first, then from the first Data
        ' sub-packet that has a non-empty value.
        Dim sNotes As String = xCont.Value("Notes")
        Dim sGreet As String = xCont.Value("Greeting")

        For Each xVals As dbPacket In xData.SubPackets
            If Len(sNotes) = 0 Then sNotes = xVals.Value("Notes")
            If Len(sGreet) = 0 Then sGreet = xVals.Value("Greeting")
        Next

        ' With a greeting, the number is moved in front of the name and the quoted greeting takes
        ' the number label. Its height is measured by wrapping it at the label width with a 200
        ' pixel limit.
        If Len(sGreet) > 0 Then
            calContactName.Text = calContactTel.Text & "  " & calContactName.Text
            calContactTel.Text = """" & sGreet & """"
            calContactTel.ForeColor = Color.Black
            ' A 1x1 bitmap is made only to get a Graphics object for MeasureString, and both are
            ' disposed straight away.
            Dim bm As New Bitmap(1, 1)
            Dim gm As Graphics = Graphics.FromImage(bm)
            Dim sz As SizeF = gm.MeasureString(calContactTel.Text, calContactTel.Font, New Size(calContactTel.Width, 200))
            gm.Dispose()
            bm.Dispose()
            calContactTel.Top = calContactName.Bottom + 3
            calContactTel.Height = sz.Height
            calContactPic.Top = calContactTel.Top + 5
            calContactPic.Image = Resources.GetPicture("Greeting16")

        ElseIf m_Type = "LOCAL" Then
            calContactTel.ForeColor = Color.Navy
            calContactTel.Top = 30
            calContactPic.Top = calContactTel.Top + 5
        Else
            calContactTel.ForeColor = Color.Navy
            calContactTel.Top = 38
            calContactPic.Top = calContactTel.Top + 5
        End If

        calNotes.Text = IIf(Len(sNotes) > 0, UCClientUi.QT("Notes:", False, "", "") & " " & sNotes, "")

        ' Notes make the header grow to fit them, and the tab area is moved below the header down
        ' to the location panel. Without notes the header has a fixed height of 68.
        If Len(sNotes) > 0 Then
            Dim bm As New Bitmap(1, 1)
            Dim gm As Graphics = Graphics.FromImage(bm)
            Dim sz As SizeF = gm.MeasureString(calNotes.Text, calNotes.Font, New Size(calNotes.Width, 200))
            gm.Dispose()
            bm.Dispose()
            calNotes.Top = calContactTel.Bottom + 5
            calNotes.Height = sz.Height
            calContact.Height = calNotes.Bottom + 10

            pnlTabArea.Top = calContact.Bottom
            pnlTabArea.Height = pnlLocation.Top - pnlTabArea.Top

        Else
            calContact.Height = 68
        End If
        pnlData.Height = pnlTabArea.Height - pnlData.Top

    End Sub
    ''' <summary>
    ''' Fills the slots in order and skips the DisplayName and ClassType entries and any entry whose
    ''' Count is exactly 0. A missing Count defaults to -1, so that entry is still shown. Each shown
    ''' entry gets the ClassType of the parent packet.
    ''' </summary>
    Private Sub ShowData(ByVal xData As dbPacket)
        On Error GoTo L0 : Dim sMod As String = "Contact.ShowData"
GoTo L1
L0:     DealError(Err.Description & "  @  " & sMod) : Resume Next
L1:

        Dim nCount As Integer = 0
        pnlData.BringToFront()
        If Not (xData Is Nothing) Then
            Dim xVals As dbPacket
            For Each xVals In xData.SubPackets
                If UCase(xVals.Name) = "DISPLAYNAME" Then Continue For
                If UCase(xVals.Name) = "CLASSTYPE" Then Continue For
                If Val(xVals.Value("Count", -1)) = 0 Then Continue For
                m_ctlData(nCount).Visible = True
                xVals.Value("ClassType") = xData.Value("ClassType")
                m_ctlData(nCount).Visible = False
                m_ctlData(nCount).Initialize(xVals)
                nCount += 1
            Next
        End If
        ' Hides the unused slots; with three entries shown, slots 3 to 7 are hidden.
        While nCount <= 7
            m_ctlData(nCount).Visible = False
            nCount += 1
        End While

    End Sub
    ''' <summary>
    ''' Coordinates of 0,0 give a plain, non-clickable label with an empty Tag. Other coordinates
    ''' are stored in Tag as "lat,long" in the invariant culture, so the decimal mark is always a
    ''' point: 51.5 and -0.12 give "51.5,-0.12".
    ''' </summary>
    Private Sub setCallLocation(ByVal sText As String, ByVal nLatitude As Double, ByVal nLongitude As Double)
        On Error GoTo L0 : Dim sMod As String = "Contact.calLocation_TextChanged"
GoTo L1
L0:     DealError(Err.Description & "  @  " & sMod) : Resume Next
L1:


        calLocation.Text = sText

        If nLongitude = 0 And nLatitude = 0 Then
            calLocation.ForeColor = Color.Black
            calLocation.Font = New Font(calLocation.Font, FontStyle.Regular)
            calLocation.Tag = ""
            calLocation.Cursor = Cursors.Arrow
        Else
            calLocation.ForeColor = Color.FromArgb(0, 0, 50)
            calLocation.Tag = nLatitude.ToString(System.Globalization.CultureInfo.InvariantCulture) & "," & nLongitude.ToString(System.Globalization.CultureInfo.InvariantCulture)
            calLocation.Cursor = Cursors.Hand
        End If

    End Sub
    ''' <summary>
    ''' Shows the current time plus m_TimeDiff hours and the zone code; with a difference of -5 at
    ''' 14:00 local it shows 09:00.
    ''' </summary>
    Private Sub m_Timer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_Timer.Tick
        On Error GoTo L0 : Dim sMod As String = "Contact.m_Timer_Tick"
GoTo L1
L0:     DealError(Err.Description & "  @  " & sMod) : Resume Next
L1:

        If m_CurrContact Is Nothing Then Exit Sub
        calTime.Text = DateAdd(Microsoft.VisualBasic.DateInterval.Hour, m_TimeDiff, Now).ToLongTimeString & " " & m_CurrContact.Value("Location\TimeZone\Code")

    End Sub
    ''' <summary>
    ''' A Tag longer than 3 characters means coordinates are set. The map URL is built at zoom 12,
    ''' centred on the Tag, and opened through OpenWeb so the host can handle it first.
    ''' </summary>
    Private Sub calLocation_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles calLocation.Click
        On Error GoTo L0 : Dim sMod As String = "Contact.calLocation_Click"
GoTo L1
L0:     DealError(Err.Description & "  @  " & sMod) : Resume Next
L1:

        If Len(calLocation.Tag) > 3 Then
            Dim sUrl As String = "http://maps.google.com/maps?z=12&ll=" & calLocation.Tag
            OpenWeb(sUrl)
        End If

    End Sub
    ''' <summary>
    ''' The underline appears only when the label is a link, while leaving always restores the
    ''' regular style.
    ''' </summary>
    Private Sub calLocation_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles calLocation.MouseEnter
        On Error GoTo L0 : Dim sMod As String = "Contact.calLocation_MouseEnter"
GoTo L1
L0:     DealError(Err.Description & "  @  " & sMod) : Resume Next
L1:

        If Len(calLocation.Tag) > 3 Then
            SetLabelFont(calLocation, FontStyle.Underline, m_LocationFont)
        End If

    End Sub
    Private Sub calLocation_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles calLocation.MouseLeave
        On Error GoTo L0 : Dim sMod As String = "Contact.calLocation_MouseLeave"
GoTo L1
L0:     DealError(Err.Description & "  @  " & sMod) : Resume Next
L1:

        SetLabelFont(calLocation, FontStyle.Regular, m_LocationFont)

    End Sub


    ''' <summary>
    ''' Binds the designer controls ctlData1 to ctlData8 to slots 0 to 7 so that ShowData can
    ''' address them by index.
    ''' </summary>
    Sub New()
        InitializeComponent()

        m_ctlData(0) = ctlData1
        m_ctlData(1) = ctlData2
        m_ctlData(2) = ctlData3
        m_ctlData(3) = ctlData4
        m_ctlData(4) = ctlData5
        m_ctlData(5) = ctlData6
        m_ctlData(6) = ctlData7
        m_ctlData(7) = ctlData8

    End Sub
    ''' <summary>
    ''' One handler for all eight data items; each item's action string is passed unchanged to
    ''' DeviceAction.
    ''' </summary>
    Private Sub ctlData_DoAction(ByVal sAction As String) Handles _
    ctlData8.DoAction, ctlData7.DoAction, ctlData6.DoAction, ctlData5.DoAction, _
     ctlData4.DoAction, ctlData3.DoAction, ctlData2.DoAction, ctlData1.DoAction
        On Error GoTo L0 : Dim sMod As String = "Contact.ctlData_DoAction"
GoTo L1
L0:     DealError(Err.Description & "  @  " & sMod) : Resume Next
L1:

        UCClientUi.DeviceAction(sAction)

    End Sub
    ''' <summary>
    ''' Re-raises the event with the same ByRef flag, so a host that sets bDone passes that answer
    ''' back to the data item.
    ''' </summary>
    Private Sub ctlData_OpenUrl(ByVal sWeb As String, ByRef bDone As Boolean) Handles _
    ctlData8.OpenUrl, ctlData7.OpenUrl, ctlData6.OpenUrl, ctlData2.OpenUrl, _
    ctlData5.OpenUrl, ctlData3.OpenUrl, ctlData4.OpenUrl, ctlData1.OpenUrl
        On Error GoTo L0 : Dim sMod As String = "Contact.ctlData_DoAction"
GoTo L1
L0:     DealError(Err.Description & "  @  " & sMod) : Resume Next
L1:

        RaiseEvent OpenUrl(sWeb, bDone)
    End Sub
    ''' <summary>
    ''' The "not found" message is set even for short numbers, but numbers under 6 characters start
    ''' no search. The filter drops the last two characters, so "01234567890" searches for
    ''' "012345678". The grid is cleared before the worker is queued.
    ''' </summary>
    Public Sub SearchSimilar(ByVal sTel As String)
        On Error GoTo L0 : Dim sMod As String = "Contact.conBtnSearch_Click"
GoTo L1
L0:     DealError(Err.Description & " @ " & sMod) : Resume Next
L1:

        conLblCreate.Text = UCClientUi.QT("The number '<1>' was not found.", False, sTel, "")

        If Len(sTel) < 6 Then Exit Sub

        Dim xFilter As New dbPacket("Filter")
        xFilter.Value("Who") = Strings.Left(sTel, Len(sTel) - 2)

        conResults.Rows.Clear()
        System.Threading.ThreadPool.QueueUserWorkItem(AddressOf Search_Async, xFilter)


    End Sub
    ''' <summary>
    ''' Runs on a thread-pool thread. The COMPANY search blocks here, and the results are handed to
    ''' the UI thread with BeginInvoke because the grid cannot be touched from this thread.
    ''' </summary>
    Public Sub Search_Async(ByVal state As Object)
        On Error GoTo L0 : Dim sMod As String = "Contact.Search_Async"
GoTo L1
L0:     DealError(Err.Description & " @ " & sMod) : Resume Next
L1:

        Dim xFil As dbPacket = state
        Dim xRes As dbResult = UCClientUi.gDevice.Search("COMPANY", xFil)

        BeginInvoke(New Search_Results_Delegate(AddressOf Search_Results), xRes.Entities)
    End Sub
    Delegate Sub Search_Results_Delegate(ByVal xRows As dbPacketList)
    ''' <summary>
    ''' Adds one grid row per result, with its phone numbers on separate lines and 20 pixels of
    ''' height per number (at least one line). Mid from position 3 removes the leading two-character
    ''' vbNewLine. The row Tag holds the id, the name cell Tag a ShowContact action, and the numbers
    ''' cell Tag an AddTel action only for the telephone system device with fewer than 3 numbers.
    ''' </summary>
    Public Sub Search_Results(ByVal xRows As dbPacketList)
        On Error GoTo L0 : Dim sMod As String = "Contact.Search_Results"
GoTo L1
L0:     DealError(Err.Description & " @ " & sMod) : Resume Next
L1:

        Dim xRow As dbPacket
        For Each xRow In xRows
            Dim sCalls As String = ""
            Dim nLines As Integer = 0
            Dim xTel As dbPacket
            For Each xTel In xRow.SubPacket("Telephone").SubPackets
                sCalls &= vbNewLine & xTel.ToString
                nLines += 1
            Next

            Dim xGridRow As New DataGridViewRow
            xGridRow.CreateCells(conResults)
            xGridRow.Tag = xRow.Id

            xGridRow.Cells(0).Value = Resources.GetPicture(xRow.Value("Icon", "Contact16"))
            xGridRow.Cells(1).Value = xRow.Value("DisplayName")
            xGridRow.Cells(1).Tag = "DeviceAction(Action=ShowContact,ContactId=" & xRow.Id & ",DeviceId=" & xRow.Value("DeviceId") & ")"

            xGridRow.Cells(2).Value = Mid(sCalls, 3)
            If UCase(xRow.Value("DeviceName")) = "TELEPHONE SYSTEM DEVICE" And nLines < 3 Then
                xGridRow.Cells(2).Tag = "DeviceAction(Action=ShowContact,ContactId=" & xRow.Id & ",DeviceId=" & xRow.Value("DeviceId") & ",AddTel=" & m_CurrContact.Value("Tel") & ")"
            End If
            xGridRow.Cells(3).Value = UCClientUi.QT(xRow.Value("Type", xRow.Value("DeviceName")), False, "", "")

            xGridRow.Cells(4).Value = xRow.Value("Address\Main\Town", xRow.Value("Town"))
            xGridRow.Height = Math.Max(1, nLines) * 20

            conResults.Rows.Add(xGridRow)
        Next

        ' The placeholder row has no Tag, so selecting it leaves Show disabled.
        If conResults.RowCount = 0 Then conResults.Rows.Add(Resources.resBlank, "No results found")

        ' Both buttons stay disabled until the selection handler enables them for a real row.
        conBtnShow.Enabled = False
        conBtnAddTel.Enabled = False

        conResults.ClearSelection()

    End Sub
    Private Sub conResults_CellContentClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles conResults.CellContentClick
        On Error GoTo L0 : Dim sMod As String = "Contact.conResults_CellContentClick"
GoTo L1
L0:     DealError(Err.Description & " @ " & sMod) : Resume Next
L1:

        ' Only clicks on the name column of a data row run an action; header clicks have a row
        ' index of -1.
        If e.RowIndex < 0 Then Exit Sub
        If e.ColumnIndex <> 1 Then Exit Sub

        UCClientUi.DeviceAction(conResults.Rows(e.RowIndex).Cells(e.ColumnIndex).Tag)



    End Sub
    Private Sub conResults_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles conResults.SelectionChanged
        On Error GoTo L0 : Dim sMod As String = "Contact.conResults_SelectionChanged"
GoTo L1
L0:     DealError(Err.Description & " @ " & sMod) : Resume Next
L1:

        ' Show needs a row Tag, and Add number is shown and enabled only when the numbers cell
        ' carries an AddTel action.
        If conResults.SelectedRows.Count <= 0 Then Exit Sub

        conBtnShow.Enabled = Len(conResults.SelectedRows(0).Tag) > 0
        conBtnAddTel.Visible = Len(conResults.SelectedRows(0).Cells(2).Tag) > 0
        conBtnAddTel.Enabled = conBtnAddTel.Visible

    End Sub
    Private Sub conBtnCreate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles conBtnCreate.Click
        On Error GoTo L0 : Dim sMod As String = "Contact.conBtnCreate_Click"
GoTo L1
L0:     DealError(Err.Description & " @ " & sMod) : Resume Next
L1:

        Dim xLoc As dbPacket = m_CurrContact.SubPacket("Location")

        Dim xValues As New dbValues
        If IsTrue(xLoc.Value("Mobile")) Or IsTrue(xLoc.Value("NonGeographic")) Then
            'Do nothing
        Else
            xValues.Value("Town") = m_CurrContact.Value("Location\DisplayName")
        End If
        xValues.Value("Tel") = m_CurrContact.Value("NiceTel", m_CurrContact.Value("Tel"))
        ' Asks the device to run CreateContact with the cached contact packet.
        m_Device.DoAction("CreateContact", "", m_CurrContact)

    End Sub
    ''' <summary>
    ''' One handler serves both buttons and picks by control name: Add number runs the action in the
    ''' numbers cell, and Show runs the action in the name cell.
    ''' </summary>
    Private Sub conBtnShow_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles conBtnShow.Click, conBtnAddTel.Click
        On Error GoTo L0 : Dim sMod As String = "Contact.conBtnShow_Click"
GoTo L1
L0:     DealError(Err.Description & " @ " & sMod) : Resume Next
L1:

        If conResults.SelectedRows.Count <= 0 Then Exit Sub
        Dim xContact As dbPacket = m_CurrContact

        Select Case UCase(sender.name)
            Case "CONBTNADDTEL" : UCClientUi.DeviceAction(conResults.SelectedRows(0).Cells(2).Tag)
            Case "CONBTNSHOW" : UCClientUi.DeviceAction(conResults.SelectedRows(0).Cells(1).Tag)
        End Select


    End Sub
    Private Sub Contact_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        On Error GoTo L0 : Dim sMod As String = "Contact.conBtnShow_Click"
GoTo L1
L0:     DealError(Err.Description & " @ " & sMod) : Resume Next
L1:

        ' Narrow layout splits the grid width into thirds, so a width of 340 gives (340 - 10) / 3
        ' = 110 per button, with Add number aligned right. Wide layout uses 120 pixel buttons
        ' spaced 5 apart.
        If pnlCreate.Width < 350 Then
            conBtnShow.Width = (conResults.Width - 10) / 3
            conBtnAddTel.Left = conResults.Width - conBtnShow.Width + conResults.Left
        Else
            conBtnShow.Width = 120
            conBtnAddTel.Left = conBtnCreate.Left + (conBtnShow.Width + 5) * 2
        End If
        conBtnShow.Left = conBtnCreate.Left + conBtnShow.Width + 5
        conBtnAddTel.Width = conBtnShow.Width
        conBtnCreate.Width = conBtnShow.Width

    End Sub
    ''' <summary>
    ''' Asks the host first through OpenUrl, and only when no handler sets bDone is the URL started
    ''' through the shell.
    ''' </summary>
    Public Sub OpenWeb(ByVal sUrl As String)
        On Error GoTo L0 : Dim sMod As String = "Contact.OpenWeb"
GoTo L1
L0:     DealError(Err.Description & " @ " & sMod) : Resume Next
L1:

        Dim bDone As Boolean
        RaiseEvent OpenUrl(sUrl, bDone)

        If Not bDone Then
            Process.Start(sUrl)
        End If
    End Sub
    Private Sub tabs_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)


    End Sub

    Delegate Sub Delegate_RedrawGrid(ByVal Packet As dbPacket)
    ''' <summary>
    ''' Runs on the thread pool from TabSelect(2) with the contact's digits as state. The number is
    ''' matched against either caller or called number by renaming the telephone filter to an OR
    ''' condition. No number sends an empty packet to RedrawGrid, so the grid stays empty.
    ''' </summary>
    Sub Async_GetCallHistory(ByVal state As Object)
        On Error GoTo L0 : Dim sMod As String = "frmContact.Async_GetCallHistory"
GoTo L1
L0:     DealError(Err.Description & "  @  " & sMod) : Resume Next
L1:

        Dim sTel As String = state
        Dim xFields As New dbFields("Start,Direction,ContactTel,CallHistoryId,CallerContact\Id,CallerContact\Name,CalledContact\Id,CalledContact\Name,CallHistory\DurationTotal,CallHistory\CallerTel,CallHistory\CalledTel,CallHistory\Missed,CallHistory\Recorded")
        Dim xFilTel As New dbFilter
        If Len(sTel) > 0 Then
            xFilTel.Add("CallHistory.CallerTel", Common.DigitsOnly(sTel, False))
            xFilTel.Add("CallHistory.CalledTel", Common.DigitsOnly(sTel, False))
        End If

        If xFilTel.Count = 0 Then
            BeginInvoke(New Delegate_RedrawGrid(AddressOf RedrawGrid), New dbPacket)
            Exit Sub
        End If

        Dim xFilter As New dbFilter
        xFilTel.Rename("Condition.Or")
        xFilter.Append(xFilTel)

        Dim xRes As dbResult = UCClientUi.gSession.dbGet("CONNECTIONHISTORY", xFilter, xFields, New dbSorts("Start", True), Nothing)


        BeginInvoke(New Delegate_RedrawGrid(AddressOf RedrawGrid), xRes.Packet.SubPacket("Entities"))
    End Sub
    ''' <summary>
    ''' Groups calls under bold date header rows, adding a header whenever the local date changes.
    ''' Consecutive rows with the same CallHistoryId on the same day are merged by adding their
    ''' ContactTel to the previous call row. Each call row's Tag is its packet, with DialTel,
    ''' DialName, DialClassType, CallId and ContactId added.
    ''' </summary>
    Private Sub RedrawGrid(ByVal Packet As dbPacket)
        On Error GoTo L0 : Dim sMod As String = "frmContact.Redraw"
GoTo L1
L0:     DealError(Err.Description & "  @  " & sMod) : Resume Next
L1:


        Dim nDateHeight As Integer = 28
        Dim nRowHeight As Integer = 22


        Dim nLastDate As New Date(1999, 1, 1)

        Dim sText As String
        Dim bMissed As Boolean
        Dim bRecord As Boolean
        Dim sTetherMatch As String
        Dim xRow As dbPacket
        Dim sDuration As String

        Dim sDirectionText As String
        Dim sSideText As String
        Dim sSideTel As String

        Dim nCount As Integer
        Dim nDuration As Integer
        Dim nDurationOriginal As Integer
        Dim nRowIndex As Integer

        Dim dStart As Date

        Dim xRecent As New DataGridViewCellStyle(grdCalls.DefaultCellStyle)
        xRecent.Font = New Font(xRecent.Font, FontStyle.Bold)
        xRecent.SelectionBackColor = Color.White
        xRecent.SelectionForeColor = Color.Black
        xRecent.Alignment = DataGridViewContentAlignment.BottomLeft

        grdCalls.Rows.Clear()

        ' m_TopDate is set from the first row before the empty check, using "00:00:00" when there
        ' are no rows.
        m_TopDate = CDate(Packet.Value("#1\Start", "00:00:00")).ToLocalTime.Date
        If Packet.Count = 0 Then Exit Sub

        Dim bRecording As Boolean = False

        ' "#" is the empty value for merging, reset at each new date so that no merge reaches
        ' across a date header.
        sTetherMatch = "#"

        For Each xRow In Packet.SubPackets


            dStart = CDate(xRow.Value("Start", "00:00:00")).ToLocalTime

            If Date.Compare(nLastDate, dStart.Date) <> 0 Then
                sText = gTranslate.TranslateDateTime(dStart, True)
                nCount = grdCalls.Rows.Add(My.Resources.TreeOpen, My.Resources.Blank1, sText)
                grdCalls.Rows(nCount).Height = nDateHeight
                grdCalls.Rows(nCount).DefaultCellStyle = xRecent

                grdCalls.Rows(nCount).Tag = New dbValues("Open=Y")

                nLastDate = dStart.Date
                sTetherMatch = "#"
            End If

            bMissed = IsTrue(xRow.Value("CallHistory\Missed"))
            sSideText = ""
            sSideTel = ""

            bRecord = IsTrue(xRow.Value("CallHistory\Recorded")) And bRecording

            If bRecord And Not grdCalls.Columns(1).Visible Then grdCalls.Columns(1).Visible = True

            ' The first letter of Direction picks the side: "I" reads the caller fields and "O"
            ' the called fields. Any other letter leaves the side empty, so the Dial fields read
            ' "CallHistory\Tel" and similar paths.
            Select Case UCase(Mid(xRow.Value("Direction"), 1, 1))
                Case "I"
                    sDirectionText = IIf(bMissed, "Missed", "In")
                    sSideText = "Caller"
                    sSideTel = "Called"
                Case "O"
                    sDirectionText = IIf(bMissed, "No ans", "Out")
                    sSideText = "Called"
                    sSideTel = "Caller"
                Case Else
                    sDirectionText = IIf(bMissed, "No ans", "Int")
            End Select

            nCount = 0
            sText = gTranslate.Translate(sDirectionText)

            ' When the original duration is set and differs from DurationTotal, both are shown as
            ' "x (y)".
            nDuration = Val(xRow.Value("DurationTotal"))
            nDurationOriginal = Val(xRow.Value("CallHistory\DurationTotal"))

            If nDurationOriginal > 0 AndAlso (nDurationOriginal <> nDuration) Then
                sDuration = gTranslate.TranslateDuration(nDuration, 1, True) & " (" & gTranslate.TranslateDuration(nDurationOriginal, 1, True) & ")"
            Else
                sDuration = gTranslate.TranslateDuration(nDuration, 2, True)
            End If

            xRow.Value("DialTel") = xRow.Value("CallHistory\" & sSideText & "Tel")
            xRow.Value("DialName") = xRow.Value(sSideText & "Contact\Name")
            xRow.Value("DialClassType") = xRow.Value(sSideText & "Contact\ClassType", "CK")


            ' The icon resource name is "Direction" plus the text without spaces, so "No ans"
            ' looks up "DirectionNoans".
            Dim bResult As System.Drawing.Bitmap = My.Resources.ResourceManager.GetObject("Direction" & Replace(sDirectionText, " ", ""))
            If sTetherMatch = xRow.Value("CallHistoryId") Then
                grdCalls.Rows(nRowIndex).Cells(3).Value &= ", " & xRow.Value("ContactTel")
            Else
                nCount = grdCalls.Rows.Add(bResult, IIf(bRecord, Resources.GetPicture("Recording16"), My.Resources.Blank1), Common.NiceDateTime(dStart.TimeOfDay, False), xRow.Value("ContactTel"), xRow.Value("CallHistory\CallerTel") & "  " & xRow.Value("CallerContact\Name"), xRow.Value("CallHistory\CalledTel") & "  " & xRow.Value("CalledContact\Name"), sText, gTranslate.TranslateDuration(Val(xRow.Value("CallHistory\DurationTotal", xRow.Value("DurationTotal"))), 2, True))
            End If

            sTetherMatch = xRow.Value("CallHistoryId")

            ' nCount stays 0 for merged rows. A real call row never has index 0 because a date
            ' header is always added first.
            If nCount <> 0 Then
                nRowIndex = nCount

                xRow.Value("CallId") = xRow.Value("CallHistoryId")
                xRow.Value("ContactId") = xRow.Value(sSideText & "Contact\Id")

                grdCalls.Rows(nCount).Height = nRowHeight
                grdCalls.Rows(nCount).Tag = xRow
            End If

        Next

    End Sub
    ''' <summary>
    ''' Highlights the chosen tab and switches between the data panel and the history grid. Choosing
    ''' tab 2 clears the grid and queues a history query for the digits of DisplayTel, or of Tel
    ''' when DisplayTel is missing.
    ''' </summary>
    Public Sub TabSelect(ByVal iTab As Integer)
        On Error GoTo L0 : Dim sMod As String = "frmContact.TabSelect"
GoTo L1
L0:     DealError(Err.Description & "  @  " & sMod) : Resume Next
L1:

        m_TabSelected = iTab

        lTab1.BackColor = IIf(iTab = 1, Color.FromArgb(-4005633), Color.Transparent)
        lTab2.BackColor = IIf(iTab = 2, Color.FromArgb(-4005633), Color.Transparent)

        pnlData.Visible = iTab = 1
        grdCalls.Visible = iTab = 2

        If iTab = 2 Then

            grdCalls.Rows.Clear()

            System.Threading.ThreadPool.QueueUserWorkItem(AddressOf Async_GetCallHistory, Common.DigitsOnly(m_CurrContact.Value("DisplayTel", m_CurrContact.Value("Tel", "")), False))

        End If

    End Sub
    Private Sub lTab_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lTab2.Click, lTab1.Click
        On Error GoTo L0 : Dim sMod As String = "frmContact.lTab_Click"
GoTo L1
L0:     DealError(Err.Description & "  @  " & sMod) : Resume Next
L1:

        ' lTab1 selects tab 1, and any other sender selects tab 2.
        TabSelect(IIf(sender Is lTab1, 1, 2))

    End Sub
    Private Sub lTab_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lTab2.MouseEnter, lTab1.MouseEnter
        On Error GoTo L0 : Dim sMod As String = "frmContact.lTab_MouseEnter"
GoTo L1
L0:     DealError(Err.Description & "  @  " & sMod) : Resume Next
L1:

        ' Hovering highlights the tab, and leaving restores the highlight of the selected tab
        ' only.
        sender.BackColor = Color.FromArgb(-4005633)

    End Sub
    Private Sub lTab_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lTab2.MouseLeave, lTab1.MouseLeave
        On Error GoTo L0 : Dim sMod As String = "frmContact.lTab_MouseLeave"
GoTo L1
L0:     DealError(Err.Description & "  @  " & sMod) : Resume Next
L1:

        lTab1.BackColor = IIf(m_TabSelected = 1, Color.FromArgb(-4005633), Color.Transparent)
        lTab2.BackColor = IIf(m_TabSelected = 2, Color.FromArgb(-4005633), Color.Transparent)

    End Sub
    ''' <summary>
    ''' For the local type only the header height is suggested; for the contact type the full
    ''' control height is returned.
    ''' </summary>
    Public ReadOnly Property SuggestedHeight()
        Get
            If m_Type = "LOCAL" Then
                Return calContact.Height
            Else
                Return Me.Height

            End If

        End Get
    End Property

    Private Sub calContact_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles calContact.Paint

    End Sub
End Class
