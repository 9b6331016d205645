' Runs contact searches and shows the results in a grid, with a bold header row for each address
' book (or one header for a company search) and the contacts listed below it. The user can expand
' and collapse groups, page through results, dial, email, open a contact, and drop a dragged call
' onto a contact to transfer it. Either Initialize overload resets the grid, adds a header row
' with a "Searching..." placeholder under it, and queues SearchContacts_Async on the thread pool.
' That worker builds one page of results and passes it through BeginInvoke to
' SearchContactsResults, which finds the header by its id and replaces the placeholder with
' contact rows. Paging runs through NavPage_TextChanged, which repeats the last kind of search
' using the shared m_Mode, m_Filter and m_Page. Row Tag packets carry "Open" on header rows and
' Dial1.., Email and DeviceId on contact rows, and most handlers ignore rows that have Open set.
Imports System.Runtime.CompilerServices
Imports UCClient
Imports UCClient.Interfaces

Partial Public Class Contacts

    ''' <summary>
    ''' When True, SearchContactsResults adds one grid row per phone number, not one multi-line row
    ''' per contact.
    ''' </summary>
    Public SingleLineMode As Boolean = False
    ''' <summary>
    ''' Semicolon-separated column settings read by LoadCustom, each entry written as
    ''' "name,displayIndex,width", e.g. "Email,2,150".
    ''' </summary>
    Public Columns As String = ""

    ''' <summary>
    ''' The contacts device searched in device mode. In company mode it is Nothing, which ShowAction
    ''' and tsNew_Click treat as a signal to use gDevice.
    ''' </summary>
    Dim m_Device As IDeviceContacts = Nothing
    ''' <summary>
    ''' Telephony device used by MakeCall, the right-click menu and drag-drop. Both Initialize
    ''' overloads set it, falling back to gDevice.
    ''' </summary>
    Dim m_DeviceT As IDeviceTelephony = Nothing
    ''' <summary>
    ''' The filter kept so that paging can repeat the search. Device searches add MaxRows, Origin
    ''' and location values to it before each search.
    ''' </summary>
    Dim m_Filter As dbFilter
    ''' <summary>
    ''' Holds ModeFilter or ModeDevice, depending on which Initialize overload ran last.
    ''' NavPage_TextChanged reads it to repeat the same kind of search.
    ''' </summary>
    Dim m_Mode As Integer = 0
    ''' <summary>
    ''' One-based page number, read by the worker threads. The worker raises values below 1 to 1
    ''' before searching.
    ''' </summary>
    Dim m_Page As Integer = 1
    ''' <summary>
    ''' Location packet whose Country values are copied into the device filter. In company mode it
    ''' is a new, empty packet.
    ''' </summary>
    Dim m_Location As dbPacket = Nothing
    ''' <summary>
    ''' Stays True except while NavPage_TextChanged is re-running Initialize. This keeps a page
    ''' change from putting the page back to 1.
    ''' </summary>
    Dim m_Reset As Boolean = True
    ''' <summary>
    ''' Bold header-row style, built in Contacts_Load. White/black selection colours keep a selected
    ''' header looking unselected.
    ''' </summary>
    Dim StyleGroup As DataGridViewCellStyle
    ''' <summary>
    ''' DialTel of the contact row under the pointer during a drag. Contacts_DragDrop sends the call
    ''' to this number.
    ''' </summary>
    Dim m_DragTarget As String = ""

    Private Const ModeFilter As Integer = 1
    Private Const ModeDevice As Integer = 2

    ''' <summary>
    ''' Rows per page. For example, page 3 covers entries 50 to 74 of a device search.
    ''' </summary>
    Private Const PageRows As Integer = 25

    ''' <summary>
    ''' Touch mode raises these to 34 and 22. InitializeGrid then replaces RowHeightLine with a
    ''' measured text height, which Grid_CellMouseClick uses to work out which phone line in a cell
    ''' was clicked.
    ''' </summary>
    Private RowHeightGroup As Integer = 28
    Private RowHeightLine As Integer = 20

    ''' <summary>
    ''' Raised with the Tag packet of a newly selected contact row. Header rows and rows without a
    ''' Tag never raise it.
    ''' </summary>
    Public Event SelectionChanged(ByVal xData As dbPacket)

    Public Sub New()

        InitializeComponent()

        ' DragOver is attached here by AddHandler, while DragEnter and DragDrop are attached
        ' through Handles clauses.
        AddHandler Me.DragOver, AddressOf Contacts_DragOver

    End Sub

    ''' <summary>
    ''' Company search. It adds one "Search results" header with Id "#" and queues the worker with
    ''' Nothing as its state. The worker then queries COMPANY and reports back under row id "#".
    ''' </summary>
    Public Sub Initialize(ByVal Filter As dbFilter)

        ' Common.DealError reports any error, and Resume Next carries on at the statement after
        ' the one that failed, so the rest of the setup still runs. The other methods use the same
        ' pattern.
        On Error GoTo Error_Handler

        ' NavPage_TextChanged is detached while the page text is reset here, so it does not start
        ' its own search with m_Mode and m_Filter as they stand before the lines below run.
        If m_Reset Then
            RemoveHandler NavPage.TextChanged, AddressOf NavPage_TextChanged
            NavPage.Text = 1
            AddHandler NavPage.TextChanged, AddressOf NavPage_TextChanged
            m_Page = 1
        End If

        'Initialize tool bar
        DialDevice1.Visible = False
        ' DialDevice1 is hidden in this mode, so the toolbar moves to the left edge.
        Toolbar.Left = 0

        m_Mode = ModeFilter
        tsDial.Visible = False
        m_Device = Nothing
        ' Calls still go through gDevice even though there is no contacts device.
        m_DeviceT = UCClientUi.gDevice

        'No connection details, show company search
        'Get Location Details
        m_Location = New dbPacket
        ' Applies the Columns layout before the grid is reset and rebuilt.
        LoadCustom()

        'Reset grid
        grdResults.Rows.Clear()
        InitializeGrid()

        'Store Filter for next/previous searching
        m_Filter = New dbFilter
        m_Filter.XmlElement = Filter.XmlElement

        ' The Id "#" matches the row id that SearchContacts_Async returns for company searches.
        ' Open=Y marks the row as an expanded group, so clicks toggle it and the contact handlers
        ' skip it.
        Dim iRow As Integer = grdResults.Rows.Add(My.Resources.TreeOpen, Resources.resBlank, QT("Search results"))
        grdResults.Rows(iRow).DefaultCellStyle = StyleGroup
        grdResults.Rows(iRow).Tag = New dbValues("Open=Y,Id=#")

        ' This placeholder must sit directly under its header, because SearchContactsResults
        ' removes the row after the header.
        iRow = grdResults.Rows.Add(Resources.resBlank, Resources.resBlank, QT("Searching") & "...")

        'Dispatch the search
        Threading.ThreadPool.QueueUserWorkItem(AddressOf SearchContacts_Async, Nothing)

        Exit Sub

Error_Handler:
        Common.DealError(Err.Description & "  @  Contacts.Initialize")
        Resume Next

    End Sub

    ''' <summary>
    ''' Device search. If the device is the common device, it adds one header group and queues one
    ''' worker for each contacts account. Otherwise it adds a single group for the given device. If
    ''' the filter is missing or empty, it stops once the grid has been cleared.
    ''' </summary>
    Public Sub Initialize(ByVal Device As IDevice, ByVal Filter As dbFilter)

        On Error GoTo Error_Handler

        tsDial.Visible = True
        If m_Reset Then
            RemoveHandler NavPage.TextChanged, AddressOf NavPage_TextChanged
            NavPage.Text = 1
            AddHandler NavPage.TextChanged, AddressOf NavPage_TextChanged
            m_Page = 1
        End If
        ' Narrows the toolbar to the New button.
        Toolbar.Width = tsNew.Width + 4
        m_Mode = ModeDevice
        m_Device = Device
        ' TryCast gives Nothing when the device has no telephony interface; the fallback a few
        ' lines below then uses gDevice.
        m_DeviceT = TryCast(Device, IDeviceTelephony)

        'Get Location Details
        LoadCustom()

        'Set default searching device if necessary
        If m_Device Is Nothing Then m_Device = UCClientUi.gDevice
        If m_DeviceT Is Nothing Then m_DeviceT = UCClientUi.gDevice

        'Get Location Details
        m_Location = gDevice.GetProperty("Location")

        ' Clear also re-initializes DialDevice1 and places the toolbar to its right.
        Clear()

        InitializeGrid()

        ' On this early exit the grid stays empty and m_Filter keeps its previous value.
        If Filter Is Nothing OrElse Filter.Count = 0 Then Exit Sub

        'Store Filter for next/previous searching
        m_Filter = New dbFilter
        m_Filter.XmlElement = Filter.XmlElement

        Dim sName As String
        Dim bHaveAB As Boolean
        Dim iRow As Integer

        ' Only the common device spreads the search across all address books.
        If UCase(m_Device.GetProperty("ShortName")) = "UCCLIENT.COMMONDEVICE" Then

            'Create rows for each address book and start searching

            bHaveAB = (libBranding.GetBrandingInteger("HideInternalAb") <> 0)

            ' bHaveAB starts True when the branding value HideInternalAb is non-zero, and then all
            ' three kinds of book below are skipped. Otherwise only the first of them to be
            ' enumerated gets a group.
            Dim vDevice As IDeviceContacts

            ' Enumerates every account that offers IDeviceContacts.
            For Each vDevice In New AccountManagement("IDeviceContacts")

                sName = CStr(vDevice.GetProperty("AbName"))
                ' Appending "" makes a Nothing AbName count as empty, so the device Name is used
                ' in its place.
                If Len(sName & "") = 0 Then sName = CStr(vDevice.GetProperty("Name"))

                ' These three kinds of device share one slot. For example, if a DEVSIP device is
                ' enumerated before the DEVUC one, the DEVSIP group appears under its own name and
                ' the DEVUC one is skipped.
                If UCase(vDevice.GetProperty("ShortName")) = "DEVUC.DEVICE" Then
                    'UCClient personal address book
                    If bHaveAB Then
                        'Showing shared address book in place.
                        Continue For
                    Else
                        ' Matches the name the worker gives DEVUC devices in the DeviceName value.
                        sName = QT("Shared Address Book")
                        bHaveAB = True
                    End If

                ElseIf UCase(vDevice.GetProperty("ShortName")) = "DEVEQUIPMENT.DEVICE" Then
                    'Equipment address book
                    If bHaveAB Then
                        'Showing shared address book in place.
                        Continue For
                    Else
                        bHaveAB = True
                    End If

                ElseIf UCase(vDevice.GetProperty("ShortName")) = "DEVSIP.DEVICE" Then
                    'Lync address book

                    If bHaveAB Then
                        'Showing shared address book in place.
                        Continue For
                    Else
                        bHaveAB = True
                    End If

                End If

                ' Gives each header the device Id, which the worker returns as sRowId so that its
                ' results land under this header.
                iRow = grdResults.Rows.Add(My.Resources.TreeOpen, Resources.resBlank, sName)
                grdResults.Rows(iRow).DefaultCellStyle = StyleGroup
                grdResults.Rows(iRow).Tag = _
                    New dbValues("Open=Y,Id=" & vDevice.Id)

                ' Placeholder row, replaced when this device's results arrive.
                iRow = grdResults.Rows.Add(Resources.resBlank, Resources.resBlank, QT("Searching") & "...")

                'Dispatch the search
                Threading.ThreadPool.QueueUserWorkItem(AddressOf SearchContacts_Async, vDevice)

            Next

        Else

            ' A single group for a device other than the common device.
            iRow = grdResults.Rows.Add(My.Resources.TreeOpen, Resources.resBlank, QT("Search results"))
            grdResults.Rows(iRow).DefaultCellStyle = StyleGroup
            grdResults.Rows(iRow).Tag = _
                New dbValues("Open=Y,Id=" & m_Device.Id)

            iRow = grdResults.Rows.Add(Resources.resBlank, Resources.resBlank, QT("Searching") & "...")

            'Dispatch the search
            Threading.ThreadPool.QueueUserWorkItem(AddressOf SearchContacts_Async, m_Device)

        End If

        Exit Sub

Error_Handler:
        Common.DealError(Err.Description & "  @  Contacts.Initialize2")
        Resume Next

    End Sub

    ''' <summary>
    ''' In touch mode it switches to a 12-point font, taller rows and doubled column widths. The
    ''' Font.Size check stops later calls from doubling the widths again. Widths saved under
    ''' "Contact" are loaded last, so they override the doubled ones.
    ''' </summary>
    Private Sub InitializeGrid()

        On Error GoTo Error_Handler

        If UCClientUi.Touch Then
            If Me.Font.Size <> 12 Then
                Me.Font = New Font(Me.Font.FontFamily, 12, Me.Font.Style)
                mnuContext.Font = Me.Font
                grdResults.ColumnHeadersHeight = 30
                RowHeightGroup = 34
                RowHeightLine = 22
                For Each dgc As DataGridViewColumn In grdResults.Columns
                    dgc.Width = dgc.Width * 2
                Next
            End If
        End If

        ' Sets the height of one text line in the current font, which overrides the fixed values
        ' above.
        Me.RowHeightLine = System.Windows.Forms.TextRenderer.MeasureText("test", Me.Font).Height

        'Load default widths
        UCClientUi.GetColumnWidths(grdResults, "Contact")

        Exit Sub

Error_Handler:
        Common.DealError(Err.Description & "  @  MessageHistory.InitializeGrid")
        Resume Next

    End Sub

    ''' <summary>
    ''' Empties the grid and rebuilds the dial-device selector. Initialize(Device, Filter) calls
    ''' this and then calls InitializeGrid again.
    ''' </summary>
    Public Sub Clear()

        On Error GoTo Error_Handler

        'Clear the results grid
        InitializeGrid()

        grdResults.Rows.Clear()
        DialDevice1.Initialize(UCClientUi.Device)
        ' With two or more dial devices, the toolbar sits to the right of DialDevice1.
        If DialDevice1.Items.Count >= 2 Then
            Toolbar.Left = DialDevice1.Right + 1
        Else
            Toolbar.Left = 2
        End If

        Exit Sub

Error_Handler:
        Common.DealError(Err.Description & "  @  Contacts.Clear")
        Resume Next

    End Sub

    ''' <summary>
    ''' Signature used to pass results from the worker thread to SearchContactsResults on the UI
    ''' thread.
    ''' </summary>
    Private Delegate Sub Delegate_SearchContactsResults(ByVal sDeviceId As String, ByVal xResults As dbPacket)
    ''' <summary>
    ''' Runs on a thread-pool thread. With Nothing as its state it searches COMPANY, and the server
    ''' pages by PageNo and MaxRows. With a device it fetches every row up to the end of the current
    ''' page and keeps only that page. It finishes by posting the results to the UI thread.
    ''' </summary>
    Private Sub SearchContacts_Async(ByVal State As Object)

        On Error GoTo Error_Handler

        Dim xResults As dbPacket = Nothing
        Dim sRowId As String = "#"
        Dim iDevice As IDeviceContacts = CType(State, IDeviceContacts)

        ' Page 0 or below would make the slice window below negative.
        If m_Page <= 0 Then m_Page = 1

        If iDevice Is Nothing Then
            'Searching company
            Dim xResult As dbResult = UCClientUi.gSession.dbGet("COMPANY", m_Filter, Nothing, _
                                                    New dbSorts("DisplayName"), _
                                                    New dbOptions("PageNo=" & m_Page & ",MaxRows=" & PageRows))

            xResults = xResult.Entities.Packet
        Else

            ' The device Id identifies the header row that these results belong under.
            sRowId = iDevice.Id

            'Get search results from device
            If m_Filter Is Nothing Then m_Filter = New dbFilter
            ' Requests every row up to the end of the page. For example, page 2 gives MaxRows=50,
            ' and the loop below keeps entries 25 to 49.
            m_Filter.Value("MaxRows") = m_Page * PageRows
            m_Filter.Value("Origin") = "AB"
            If m_Location IsNot Nothing Then
                ' Adds the location's dialling context to the filter so the device can interpret
                ' the numbers.
                m_Filter.Value("CountryCallingCode") = m_Location.Value("Country\Code")
                m_Filter.Value("CountryCode") = m_Location.Value("Country\CountryCode")
                m_Filter.Value("LanguageCode") = m_Location.Value("Country\LanguageCode")
                m_Filter.Value("InternationalAccess") = m_Location.Value("Country\InternationalAccess")
                m_Filter.Value("StdAccess") = m_Location.Value("Country\StdAccess")
            End If

            Dim xResult As dbResult
            ' Cached devices are searched through gDevice's SearchCache, keyed by device id.
            ' Others are searched directly. Each call is given m_Filter.Clone().
            If Common.IsTrue(iDevice.GetProperty("Cached")) Then
                xResult = CType(UCClientUi.gDevice, Device).SearchCache(iDevice.Id, "Contact", _
                                                                        m_Filter.Clone())
            Else
                xResult = iDevice.Search("Contact", m_Filter.Clone())
            End If

            ' Gives the loop below a result to enumerate even when the search returns Nothing.
            If xResult Is Nothing Then xResult = New dbResult("FAILURE")

            xResults = New dbPacket
            Dim xData As dbPacket
            Dim iCnt As Integer = 0

            For Each xData In xResult.Entities

                ' Keeps indexes (m_Page-1)*25 to m_Page*25-1. For page 3 that is entries 50 to 74.
                If iCnt >= (m_Page - 1) * PageRows And iCnt <= (m_Page * PageRows) - 1 Then

                    ' DisplayName is set here so that the sort below can use it.
                    xData.Value("DisplayName") = UCClientUi.GetDisplayName(xData)
                    xResults.Append(xData)

                End If

                iCnt += 1

            Next

            ' Only the page slice is sorted, not the whole result set.
            xResults.Sort("DisplayName")

        End If

        ' Device type and name travel as values on the results packet. SearchContactsResults reads
        ' them, removes them and copies them onto each contact.
        If iDevice IsNot Nothing Then

            'Searching local device
            xResults.Value("DeviceType") = iDevice.GetProperty("ShortName")

            Select Case UCase(xResults.Value("DeviceType"))

                ' DEVUC books are named "Shared Address Book", the same as their header row.
                Case "DEVUC.DEVICE"
                    xResults.Value("DeviceName") = QT("Shared Address Book")

                Case Else
                    xResults.Value("DeviceName") = iDevice.GetProperty("Name")

            End Select

        End If

        ' BeginInvoke queues SearchContactsResults on the UI thread without waiting, so grid rows
        ' are only changed from the UI thread.
        Me.BeginInvoke(New Delegate_SearchContactsResults(AddressOf SearchContactsResults), _
                       sRowId, xResults)

        Exit Sub

Error_Handler:
        Common.DealError(Err.Description & "  @  Contacts.SearchContacts_Async")
        Resume Next

    End Sub

    ''' <summary>
    ''' Runs on the UI thread. It finds the header whose Tag Id equals sDeviceId, removes the
    ''' placeholder below it and inserts the contact rows there in order. Each group therefore fills
    ''' in place whatever order the workers finish in.
    ''' </summary>
    Private Sub SearchContactsResults(ByVal sDeviceId As String, ByVal xResults As dbPacket)

        On Error GoTo Error_Handler

        Dim xImage As Bitmap = Nothing
        Dim sName As String = Nothing
        Dim sTemp As String = Nothing
        Dim iRowC As Integer
        Dim iLineP As Integer
        Dim iLineC As Integer
        Dim xTel As dbPacket
        Dim xAddr As dbPacket

        If xImage Is Nothing Then xImage = CType(Resources.resBlank, Bitmap)

        Dim sId As String
        Dim sAdd As String

        ' Read and removed here, then copied onto each contact below.
        Dim sDeviceType As String = CStr(xResults.Value("DeviceType"))
        xResults.Remove("DeviceType")
        Dim sDeviceName As String = CStr(xResults.Value("DeviceName"))
        xResults.Remove("DeviceName")

        SyncLock grdResults

            ' If no row matches, the loop ends with iRowC equal to RowCount.
            For iRowC = 0 To grdResults.RowCount - 1
                xTel = CType(grdResults.Rows(iRowC).Tag, dbPacket)
                If xTel Is Nothing Then Continue For
                If xTel.Id = sDeviceId Then Exit For
            Next iRowC

            ' This happens when the grid was cleared by a newer search before these results
            ' arrived; the results are then dropped.
            If iRowC >= grdResults.RowCount Then
                'not found
                Exit Sub
            End If

            'skip "searching" row
            iRowC += 1

            'delete searching
            grdResults.Rows.RemoveAt(iRowC)

            ' An empty first page shows "(Not found)", and an empty later page shows "(No more
            ' entries)".
            If xResults.Count = 0 Then
                grdResults.Rows.Insert(iRowC, Resources.resBlank, Resources.resBlank, QT(IIf(m_Page = 1, "(Not found)", "(No more entries)")))
            End If

            'Loop through subpackets (each represents a contact)
            For Each xContact As dbPacket In xResults.SubPackets

                ' ShowAction later uses DeviceId to pick the device that opens the contact.
                xContact.Value("DeviceId") = sDeviceId
                xContact.Value("DeviceType") = sDeviceType
                xContact.Value("DeviceName") = sDeviceName

                'Gather telephone numbers together
                xTel = xContact.SubPacket("Telephone")
                ' iLineP counts the non-empty numbers, which are stored as Dial1, Dial2 and so on.
                sTemp = "" : iLineC = 1 : iLineP = 0
                For Each xPhone As dbPacket In xTel.SubPackets
                    ' Numbers named "Phone..." get no prefix; any other number gets the first
                    ' letter of its translated name followed by ": ". For example, Phone1 "123"
                    ' then a second number "456" give "123" and "X: 456" on two lines, with
                    ' Dial1=123 and Dial2=456.
                    If Len(xPhone.ToString) > 0 Then
                        sName = xPhone.Name
                        If Microsoft.VisualBasic.Left(sName, 5) = "Phone" Then
                            'If it's a standard telephone drop the generic name
                            sName = ""
                        Else
                            'Otherwise use the first initial
                            sName = Microsoft.VisualBasic.Left(QT(sName), 1) & ": "
                        End If
                        sTemp &= vbCrLf & sName & xPhone.ToString
                        ' The Dial index matches the line number in the cell, which a click on
                        ' column 3 works out from the pointer's Y position.
                        iLineP += 1 : xContact.Value("Dial" & iLineP) = xPhone.ToString
                    End If
                Next
                iLineC = Math.Max(iLineC, iLineP)

                '' Gather location information together
                iLineP = 0
                xAddr = xContact.SubPacket("Address")
                sAdd = ""
                For Each xAdd As dbPacket In xAddr.SubPackets
                    ' Prefers the Town of each address and uses the whole inner text only when
                    ' there is no Town.
                    If Len(xAdd.Value("Town")) > 0 Then
                        sAdd &= vbCrLf & xAdd.Value("Town")
                        iLineP += 1
                    ElseIf Len(xAdd.InnerText) > 0 Then
                        sAdd &= vbCrLf & xAdd.InnerText
                        iLineP += 1
                    End If
                Next
                iLineC = Math.Max(iLineC, iLineP)

                ' Mid from position 3 removes the leading vbCrLf added before the first entry; an
                ' empty string stays empty.
                sTemp = Mid(sTemp, 3)
                sAdd = Mid(sAdd, 3)

                ' Email2, when present, goes on a second line of the email cell.
                sId = xContact.Value("Email")
                If xContact.HasValue("Email2") Then sId &= vbCrLf & xContact.Value("Email2")

                ' Single-line mode adds one row per number. Splitting on the CR alone leaves an LF
                ' at the start of every piece after the first, which Replace removes. An empty
                ' sTemp still gives one piece, so a contact with no number still gets a row.
                If Me.SingleLineMode Then
                    iLineP = 1
                    For Each sLine As String In sTemp.Split(CType(vbCrLf, Char))
                        If Len(sLine) = 0 And iLineP > 1 Then Continue For
                        If iLineP = 1 Then
                            grdResults.Rows.Insert(iRowC, xImage, Resources.resBlank, xContact.Value("DisplayName"), Replace(sLine, vbLf, ""), xContact.Value("Email"), sAdd)
                        Else
                            ' Later rows show Email plus the row number, so the second row shows
                            ' Email2.
                            grdResults.Rows.Insert(iRowC, xImage, Resources.resBlank, xContact.Value("DisplayName"), Replace(sLine, vbLf, ""), xContact.Value("Email" & (iLineP)), "")
                        End If
                        ' Each row's clone gets its own number as Telephone\#1 and Dial1, so
                        ' dialling or GetSuggestionTel on that row uses that row's number.
                        xContact.Value("Telephone\#1") = Replace(sLine, vbLf, "")
                        xContact.Value("Dial1") = Replace(sLine, vbLf, "")
                        grdResults.Rows(iRowC).Cells(2).ToolTipText = CStr(xContact.Value("DisplayName"))
                        grdResults.Rows(iRowC).Tag = xContact.Clone
                        ' Moving iRowC down puts the next insert below this row.
                        iLineP += 1 : iRowC += 1
                    Next
                Else
                    ' Multi-line mode adds one row per contact, with the contact packet itself as
                    ' its Tag.
                    grdResults.Rows.Insert(iRowC, xImage, Resources.resBlank, xContact.Value("DisplayName"), sTemp, sId, sAdd)
                    grdResults.Rows(iRowC).Cells(2).ToolTipText = CStr(xContact.Value("DisplayName"))
                    grdResults.Rows(iRowC).Tag = xContact
                    iRowC += 1
                End If

            Next

        End SyncLock

        Exit Sub

Error_Handler:
        Common.DealError(Err.Description & "  @  Contacts.SearchContactsResults")
        Resume Next

    End Sub

    ''' <summary>
    ''' Only changes the page text. NavPage_TextChanged then runs the search.
    ''' </summary>
    Private Sub Nav_Click(ByVal sender As Object, ByVal e As EventArgs) Handles NavRight.Click, NavLeft.Click

        On Error GoTo Error_Handler

        If sender.name = "NavLeft" Then
            ' Val returns 0 for empty or non-numeric text, and NavPage_TextChanged raises any
            ' value below 1 back to 1.
            NavPage.Text = Val(NavPage.Text) - 1
        Else
            NavPage.Text = Val(NavPage.Text) + 1
        End If

        Exit Sub

Error_Handler:
        Common.DealError(Err.Description & " @ Contacts.Nav_Click")
        Resume Next

    End Sub

    Private Sub NavPage_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles NavPage.TextChanged

        On Error GoTo Error_Handler

        Dim xResults As New dbResult

        ' Setting the text to 1 raises TextChanged again, and that second call searches page 1.
        If Val(NavPage.Text) < 1 Then

            NavPage.Text = 1

        Else

            m_Page = Val(NavPage.Text)

            ' With m_Reset False, Initialize keeps the new page instead of resetting it to 1. The
            ' flag is restored straight after.
            m_Reset = False

            Select Case m_Mode

                Case ModeDevice
                    'Perform connection based search
                    Initialize(m_Device, m_Filter)

                Case ModeFilter
                    'Perform filter based search
                    Initialize(m_Filter)

            End Select
            m_Reset = True

        End If

        Exit Sub

Error_Handler:
        Common.DealError(Err.Description & " @ Contacts.NavPage_TextChanged")
        Resume Next

    End Sub

    ''' <summary>
    ''' Rows without an Id are ignored. The device that opens the contact depends on the DeviceId
    ''' stored on the row, and rows without a DeviceId get a message.
    ''' </summary>
    Private Sub ShowAction(ByVal xRow As dbPacket)

        On Error GoTo Error_Handler

        Dim sDeviceId As String = CStr(xRow.Value("DeviceId"))
        Dim sRowId As String = CStr(xRow.Value("Id"))

        If Len(sRowId) = 0 Then Exit Sub

        Dim xDevice As IDeviceContacts = Nothing

        If Len(sDeviceId) <> 0 Then
            ' A contact from the current device uses m_Device, or gDevice in company search. Others
            ' are looked up by the DeviceId stored on the row.
            If m_Device Is Nothing Then
                xDevice = CType(UCClientUi.gDevice, IDeviceContacts)
            ElseIf sDeviceId = m_Device.Id Then
                xDevice = m_Device
            Else
                xDevice = CType(AccountManagementGlobal.GetDevice(sDeviceId), IDeviceContacts)
            End If
        End If

        If xDevice Is Nothing Then
            MsgBox(QT("Could not show contact"))
            Exit Sub
        End If

        xDevice.DoAction("ShowContact", sRowId, xRow)

        Exit Sub

Error_Handler:
        Common.DealError(Err.Description & "  @  ShowAction")
        Resume Next

    End Sub

    Private Sub ts_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsShowContact.Click, tsDial.Click

        On Error GoTo Error_Handler

        ' mnuContext.Tag holds the row packet set by the last right-click.
        Dim xRow As dbPacket = CType(mnuContext.Tag, dbPacket)
        If xRow Is Nothing Then Exit Sub

        Select Case UCase(sender.name)

            Case "TSDIAL"
                ' Uses the row's DialTel value, not one of the Dial1.. numbers listed in the
                ' drop-down.
                MakeCall(CStr(xRow.Value("DialTel")))

            Case "TSSHOWCONTACT"
                ShowAction(xRow)

        End Select

        Exit Sub

Error_Handler:
        Common.DealError(Err.Description & "  @  ts_Click")
        Resume Next

    End Sub

    ''' <summary>
    ''' A drop-down item's ToString returns its text, which is the number added by
    ''' Grid_CellMouseClick.
    ''' </summary>
    Private Sub tsDial_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        On Error GoTo Error_Handler

        MakeCall(sender.ToString)

        Exit Sub

Error_Handler:
        Common.DealError(Err.Description & "  @  tsDial_Click")
        Resume Next

    End Sub

    ''' <summary>
    ''' A CONNECTED connection sets the state to OFFHOOK, and a HELDXFER connection then overrides
    ''' that to HELD. In the OFFHOOK state, tsDial.Tag "TRANSFER" (set by the last right-click)
    ''' gives a blind transfer and any other tag sets up a transfer. Any other state places a new
    ''' call.
    ''' </summary>
    Public Sub MakeCall(ByVal sTel As String)

        On Error GoTo Error_Handler

        If Len(sTel) = 0 Then Exit Sub

        'Detect whether a call is currently active
        Dim sState As String = m_DeviceT.State
        ' Order matters here: with both a connected and a held-transfer connection, the state ends
        ' as HELD and a plain call is made.
        If Len(m_DeviceT.GetConnectionId("CONNECTED")) > 0 Then sState = "OFFHOOK"
        If Len(m_DeviceT.GetConnectionId("HELDXFER")) > 0 Then sState = "HELD"
        If sState = "OFFHOOK" Then
            If tsDial.Tag = "TRANSFER" Then m_DeviceT.TransferBlind("*", sTel) Else m_DeviceT.SetupTransfer("*", sTel)
        Else
            m_DeviceT.MakeCall(sTel)
        End If

        Exit Sub

Error_Handler:
        Common.DealError(Err.Description & "  @  MakeCall")
        Resume Next

    End Sub

    Private Sub tsEmail_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        On Error GoTo Error_Handler

        Dim sAddr As String = sender.ToString
        ' Opens the address through the shell's mailto handler.
        If Len(sAddr) > 0 Then Process.Start("mailto:" & sAddr)

        Exit Sub

Error_Handler:
        Common.DealError(Err.Description & "  @  tsEmail_Click")
        Resume Next

    End Sub

    Private Sub grdResults_CellDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdResults.CellDoubleClick

        On Error GoTo Error_Handler

        ' Header rows (which have Open set) and rows without a Tag never open a contact.
        If e.RowIndex < 0 Then Exit Sub
        Dim xMsg As dbPacket = CType(grdResults.Rows(e.RowIndex).Tag, dbPacket)
        If xMsg Is Nothing Then Exit Sub
        If Len(xMsg.Value("Open")) > 0 Then Exit Sub

        ShowAction(xMsg)

        Exit Sub

Error_Handler:
        Common.DealError(Err.Description & "  @  grdResults_CellDoubleClick")
        Resume Next

    End Sub

    ''' <summary>
    ''' Shows the highlighted tree icon on group rows while the pointer is over columns 0 to 2.
    ''' Grid_CellMouseLeave restores the plain icon.
    ''' </summary>
    Private Sub Grid_CellMouseEnter(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles grdResults.CellMouseEnter

        On Error GoTo Error_Handler

        If e.RowIndex < 0 Then Exit Sub
        Dim xRow As dbPacket = CType(grdResults.Rows(e.RowIndex).Tag, dbPacket)
        If xRow Is Nothing Then Exit Sub

        If e.ColumnIndex <= 2 Then
            If xRow Is Nothing Then Exit Sub
            If xRow.Value("Open") = "Y" Then
                grdResults.Rows(e.RowIndex).Cells(0).Value = My.Resources.TreeOpenHi
            ElseIf xRow.Value("Open") = "N" Then
                grdResults.Rows(e.RowIndex).Cells(0).Value = My.Resources.TreeClosedHi
            End If
        End If

        Exit Sub

Error_Handler:
        Common.DealError(Err.Description & "  @  Grid_CellMouseEnter")
        Resume Next

    End Sub

    Private Sub Grid_CellMouseLeave(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles grdResults.CellMouseLeave

        On Error GoTo Error_Handler

        If e.RowIndex < 0 Then Exit Sub
        Dim xRow As dbPacket = CType(grdResults.Rows(e.RowIndex).Tag, dbPacket)
        If xRow Is Nothing Then Exit Sub

        If e.ColumnIndex <= 2 Then
            If xRow.Value("Open") = "Y" Then
                grdResults.Rows(e.RowIndex).Cells(0).Value = My.Resources.TreeOpen
            ElseIf xRow.Value("Open") = "N" Then
                grdResults.Rows(e.RowIndex).Cells(0).Value = My.Resources.TreeClosed
            End If
        End If

        Exit Sub

Error_Handler:
        Common.DealError(Err.Description & "  @  Grid_CellMouseLeave")
        Resume Next

    End Sub

    ''' <summary>
    ''' In right-to-left languages the arrow images are swapped, so each button still points the way
    ''' the page changes.
    ''' </summary>
    Public Sub Translate()

        On Error GoTo Error_Handler

        UCClientUi.Translate(Me)
        UCClientUi.Translate(Navigation)
        UCClientUi.Translate(mnuContext)
        UCClientUi.Translate(Toolbar)
        If UCClientUi.gTranslate.RightToLeft Then
            NavLeft.Image = Resources.GetPicture("PageRight")
            NavRight.Image = Resources.GetPicture("PageLeft")
        End If

        Exit Sub

Error_Handler:
        Common.DealError(Err.Description & "  @  Contacts.Translate")
        Resume Next

    End Sub

    ''' <summary>
    ''' Header rows added by Initialize only get the bold style once this handler has built
    ''' StyleGroup.
    ''' </summary>
    Private Sub Contacts_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        On Error GoTo Error_Handler

        StyleGroup = New DataGridViewCellStyle(grdResults.DefaultCellStyle)
        StyleGroup.Font = New Font(StyleGroup.Font, FontStyle.Bold)
        StyleGroup.SelectionBackColor = Color.White
        StyleGroup.SelectionForeColor = Color.Black
        StyleGroup.Alignment = DataGridViewContentAlignment.BottomLeft

        grdResults.Rows.Clear()

        Exit Sub

Error_Handler:
        Common.DealError(Err.Description & "  @  Contacts.Load")
        Resume Next

    End Sub

    ''' <summary>
    ''' A left click on column 0 or 2 toggles a group, and a left click on column 3 dials the number
    ''' on the line under the pointer. A right click sets up and shows the context menu for that
    ''' row.
    ''' </summary>
    Private Sub Grid_CellMouseClick(ByVal sender As Object, ByVal e As DataGridViewCellMouseEventArgs) Handles grdResults.CellMouseClick

        On Error GoTo Error_Handler

        Dim bOpen As Boolean
        Dim xRow As dbPacket
        Dim iLine As Integer
        Dim sDigits As String

        If e.RowIndex < 0 Then Exit Sub

        If e.Button = System.Windows.Forms.MouseButtons.Left Then
            xRow = CType(grdResults.Rows(e.RowIndex).Tag, dbPacket)
            If xRow Is Nothing Then Exit Sub

            Select Case e.ColumnIndex

                Case 0, 2
                    'Expand/contract group at row 
                    If xRow.Value("Open") = "Y" Then
                        grdResults.Rows(e.RowIndex).Cells(0).Value = My.Resources.TreeClosedHi
                        xRow.Value("Open") = "N"
                        bOpen = False
                    ElseIf xRow.Value("Open") = "N" Then
                        grdResults.Rows(e.RowIndex).Cells(0).Value = My.Resources.TreeOpenHi
                        xRow.Value("Open") = "Y"
                        bOpen = True
                    Else
                        Exit Sub
                    End If
                    ' Passes the index of the first row under the header along with the new open
                    ' state.
                    GridRowsOpenClose(grdResults, e.RowIndex + 1, bOpen)

                Case 1
                    'Customised according to grid row type
                    Exit Sub

                Case 3
                    'get row number
                    iLine = CInt(Int(e.Y / Me.RowHeightLine) + 1)
                    MakeCall(xRow.Value("Dial" & iLine))

                Case Else
                    'No matching column clicked
                    Exit Sub

            End Select

        ElseIf e.Button = Windows.Forms.MouseButtons.Right Then

            'Detect whether a call is currently active
            Dim sState As String = m_DeviceT.State
            If Len(m_DeviceT.GetConnectionId("CONNECTED")) > 0 Then sState = "OFFHOOK"
            If Len(m_DeviceT.GetConnectionId("HELDXFER")) > 0 Then sState = "HELD"

            ' Labels the dial item Consult or Transfer according to the device's Consult
            ' capability. MakeCall reads the matching Tag.
            If sState = "OFFHOOK" Then
                ' The current user thinks a call is in progress

                Dim xCapabilities As dbPacket = CType(gDevice.GetProperty("Capabilities"), _
                                                            dbPacket)
                If Common.IsTrue(xCapabilities.Value("Consult", "1")) Then
                    tsDial.Text = UCClientUi.trConsult
                    tsDial.Tag = "CONSULT"
                Else
                    tsDial.Text = QT("&Transfer", True)
                    tsDial.Tag = "TRANSFER"
                End If

            Else

                tsDial.Text = UCClientUi.Translate("Make call")
                tsDial.Tag = "MAKECALL"

            End If

            '  Highlight the row where the mouse has been clicked, and show the
            '  context menu.
            grdResults.Rows(e.RowIndex).Selected = True
            Dim rct As Rectangle = grdResults.GetCellDisplayRectangle(e.ColumnIndex, e.RowIndex, True)
            xRow = CType(grdResults.Rows(e.RowIndex).Tag, dbPacket)
            If xRow Is Nothing Then Exit Sub
            mnuContext.Tag = xRow

            tsDial.DropDownItems.Clear()
            ' The drop-down offers at most ten numbers, Dial1 to Dial10.
            For iLine = 1 To 10
                sDigits = CStr(xRow.Value("Dial" & iLine))
                If Len(sDigits) > 0 Then
                    tsDial.DropDownItems.Add(sDigits, Resources.GetPicture("Dial16"), AddressOf tsDial_Click)
                End If
            Next
            If tsDial.DropDownItems.Count = 0 Then
                tsDial.DropDownItems.Add(QT("(None)"))
            End If

            Dim sMail As String = CStr(xRow.Value("Email"))
            tsEmail.DropDownItems.Clear()
            If Len(sMail) = 0 Then
                tsEmail.DropDownItems.Add(QT("(None)"))
            Else
                tsEmail.DropDownItems.Add(sMail, Resources.GetPicture("Email16"), AddressOf tsEmail_Click)
            End If

            ' Opens the menu at the pointer, 14 pixels higher.
            mnuContext.Show(grdResults, New System.Drawing.Point(rct.Left + e.X, rct.Top + e.Y - 14), ToolStripDropDownDirection.Right)

        End If

        Exit Sub

Error_Handler:
        Common.DealError(Err.Description & " @ Contacts.Grid_CellMouseClick")
        Resume Next

    End Sub

    ''' <summary>
    ''' Column 2 opens the contact for contact rows, and column 4 starts an email to the row's
    ''' Email.
    ''' </summary>
    Private Sub grdResults_CellContentClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdResults.CellContentClick

        On Error GoTo Error_Handler

        If e.RowIndex < 0 Then Exit Sub
        Dim xRow As dbPacket = CType(grdResults.Rows(e.RowIndex).Tag, dbPacket)
        If xRow Is Nothing Then Exit Sub

        Dim sDigits As String

        Select Case e.ColumnIndex

            Case 2
                'Open link
                If Len(xRow.Value("Open")) > 0 Then Exit Sub
                ShowAction(xRow)

            Case 4
                'Email was clicked
                sDigits = CStr(xRow.Value("Email"))
                If Len(sDigits) > 0 Then Process.Start("mailto:" & sDigits)

        End Select

        Exit Sub

Error_Handler:
        Common.DealError(Err.Description & "  @  Contacts.grdResults_CellContentClick")
        Resume Next

    End Sub

    ''' <summary>
    ''' For each entry it sets the width (at least 10) and, when the index is positive, the display
    ''' index. Names not found in the grid are skipped. For example, "Email,2,5" gives width 10 and
    ''' DisplayIndex 2.
    ''' </summary>
    Public Sub LoadCustom()

        On Error GoTo Error_Handler

        Dim sSettings() As String
        Dim xColumn As DataGridViewColumn

        For Each sDetail As String In Columns.Split(";"c)

            If Len(sDetail) = 0 Then Continue For
            sSettings = sDetail.Split(","c)
            xColumn = grdResults.Columns(sSettings(0))
            If xColumn Is Nothing Then Continue For
            xColumn.Width = CType(Math.Max(Conversion.Val(sSettings(2)), 10), Integer)
            If Conversion.Val(sSettings(1)) > 0 Then xColumn.DisplayIndex = CType(Conversion.Val(sSettings(1)), Integer)

        Next

        Exit Sub

Error_Handler:
        Common.DealError(Err.Description & " @ Contacts.LoadCustom")
        Resume Next

    End Sub

    ''' <summary>
    ''' MoveUpDown sends key messages to this handle.
    ''' </summary>
    Public ReadOnly Property GridHandle() As IntPtr
        Get
            Return grdResults.Handle
        End Get
    End Property

    ''' <summary>
    ''' Left collapses and Right expands the selected group row. Up and every other key, including
    ''' Down, are ignored.
    ''' </summary>
    Private Sub grdResults_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles grdResults.KeyUp

        On Error GoTo Error_Handler

        Select Case e.KeyCode
            'Up/down
            Case Keys.Up
                Exit Sub
                '    Left/right
            Case Keys.Left, Keys.Right
                'Currency has changed in some way
            Case Else
                'Not interested.
                Exit Sub
        End Select

        If grdResults.SelectedRows.Count = 0 Then Exit Sub

        Dim xRow As dbPacket = CType(grdResults.SelectedRows(0).Tag, dbPacket)
        If xRow Is Nothing Then Exit Sub

        'Nothing doing if nothing open.
        If Len(xRow.Value("Open")) = 0 Then Exit Sub

        Dim bOpen As Boolean

        If e.KeyCode = Keys.Left Then
            'Left
            grdResults.SelectedRows(0).Cells(0).Value = My.Resources.TreeClosed

            xRow.Value("Open") = "N"
            bOpen = False
        Else
            'Right
            grdResults.SelectedRows(0).Cells(0).Value = My.Resources.TreeOpen

            xRow.Value("Open") = "Y"
            bOpen = True
        End If

        GridRowsOpenClose(grdResults, grdResults.SelectedRows(0).Index + 1, bOpen)

        Exit Sub

Error_Handler:
        Common.DealError(Err.Description & " @ Contacts.grdResults_KeyUp")
        Resume Next

    End Sub

    ''' <summary>
    ''' Returns the selected contact's DisplayName, or "" when nothing is selected, the row is a
    ''' header, or the packet is not Valid.
    ''' </summary>
    Public Function GetSuggestionText(ByVal sStart As String) As String

        On Error GoTo Error_Handler

        If grdResults.SelectedRows.Count = 0 Then Return ""

        Dim xRow As dbPacket = CType(grdResults.SelectedRows(0).Tag, dbPacket)
        If xRow Is Nothing OrElse Not xRow.Valid Then Return ""

        If Len(xRow.Value("Open")) > 0 Then Return ""

        Return CStr(xRow.Value("DisplayName"))

Error_Handler:
        Common.DealError(Err.Description & " @ Contacts.GetSuggestionText")
        Resume Next

    End Function

    Public Function GetSuggestionTel() As String

        On Error GoTo Error_Handler

        If grdResults.SelectedRows.Count = 0 Then Return ""

        Dim xRow As dbPacket = CType(grdResults.SelectedRows(0).Tag, dbPacket)
        If xRow Is Nothing OrElse Not xRow.Valid Then Return ""

        If Len(xRow.Value("Open")) > 0 Then Return ""

        ' In single-line mode this is the number of the selected row.
        Return Common.DigitsOnly(CStr(xRow.Value("Telephone\#1")), True)

Error_Handler:
        Common.DealError(Err.Description & " @ Contacts.GetSuggestionTel")
        Resume Next

    End Function

    ''' <summary>
    ''' Sends a key-down and key-up for the given key code to the grid, which then moves its
    ''' selection as if the key had been pressed.
    ''' </summary>
    Public Sub MoveUpDown(ByVal kUpDown As Integer, ByVal e As System.Windows.Forms.KeyEventArgs)

        On Error GoTo Error_Handler

        Dim dWord As Integer = 0
        ' The &HC0000000 in the key-up lParam sets the previous-state and transition bits that a
        ' key release carries.
        Win32.SendMessage(CType(GridHandle, Integer), WM_KEYDOWN, CType(kUpDown, UShort), dWord)
        Win32.SendMessage(CType(GridHandle, Integer), WM_KEYUP, CType(kUpDown, UShort), dWord + &HC0000000)

        Exit Sub

Error_Handler:
        Common.DealError(Err.Description & " @ Contacts.MoveUpDown")
        Resume Next

    End Sub

    ''' <summary>
    ''' The getter reports whether the toolbar is enabled. The setter shows or hides it and sizes it
    ''' to the New button's text width plus 26 pixels.
    ''' </summary>
    Public Property ShowAdd() As Boolean
        Get
            Return Toolbar.Enabled
        End Get
        Set(ByVal value As Boolean)

            Dim xGraph As System.Drawing.Graphics = Me.CreateGraphics
            Dim iWidth As Long = CLng(xGraph.MeasureString(tsNew.Text, tsNew.Font, 1000).Width)
            xGraph.Dispose()

            Toolbar.Visible = value
            Toolbar.Enabled = value
            Toolbar.Width = CType(iWidth + 26, Integer)
        End Set
    End Property

    Private Sub tsNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsNew.Click

        On Error GoTo Error_Handler

        ' Falls back to gDevice in company mode and keeps it in m_Device.
        If m_Device Is Nothing Then m_Device = CType(UCClientUi.gDevice, IDeviceContacts)

        m_Device.DoAction("CreateContact", "", Nothing)

        Exit Sub

Error_Handler:
        Common.DealError(Err.Description & " @ Contacts.tsNew_Click")
        Resume Next

    End Sub

    Private Sub grdResults_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles grdResults.SelectionChanged

        On Error GoTo Error_Handler

        ' Only contact rows with a Valid packet raise SelectionChanged. Header rows and empty
        ' selections are skipped.
        If grdResults.SelectedRows.Count = 0 Then Exit Sub

        Dim xRow As dbPacket = CType(grdResults.SelectedRows(0).Tag, dbPacket)
        If xRow Is Nothing OrElse Not xRow.Valid Then Exit Sub

        If Len(xRow.Value("Open")) > 0 Then Exit Sub

        RaiseEvent SelectionChanged(xRow)

        Exit Sub

Error_Handler:
        Common.DealError(Err.Description & " @ Contacts.m_Grid_SelectionChanged")
        Resume Next

    End Sub

    ''' <summary>
    ''' A call dragged over a contact row targets that row's number; a drop is allowed only there.
    ''' </summary>
    Private Sub Contacts_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)

        On Error GoTo Error_Handler

        ' Cleared on every move, so dragging off a contact row (or onto one without DialTel)
        ' disallows the drop.
        m_DragTarget = ""
        Dim pt As Point = grdResults.PointToClient(New Point(e.X, e.Y))
        Dim hit As DataGridView.HitTestInfo = grdResults.HitTest(pt.X, pt.Y)
        If hit.RowIndex >= 0 AndAlso Not grdResults.Rows(hit.RowIndex).Tag Is Nothing Then
            m_DragTarget = CType(grdResults.Rows(hit.RowIndex).Tag, dbPacket).Value("DialTel", "")
        End If
        ' A Move is allowed only when there is a target number and the dragged data holds a
        ' dbPacket.
        e.Effect = IIf(Len(m_DragTarget) > 0 And e.Data.GetDataPresent(GetType(dbPacket)), DragDropEffects.Move, DragDropEffects.None)

        Exit Sub

Error_Handler:
        Common.DealError(Err.Description & " @ Contacts.DragOver")
        Resume Next

    End Sub

    Private Sub Contacts_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragEnter

        On Error GoTo Error_Handler

        ' Starts each drag with no target until DragOver finds one.
        m_DragTarget = ""

        Exit Sub

Error_Handler:
        Common.DealError(Err.Description & " @ Contacts.DragEnter")
        Resume Next

    End Sub

    ''' <summary>
    ''' A ringing call is deflected to m_DragTarget. A connected or held call gets a transfer set up
    ''' to it. Calls in other states, or without an Id, are left as they are.
    ''' </summary>
    Private Sub Contacts_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragDrop

        On Error GoTo Error_Handler

        If e.Data.GetDataPresent(GetType(dbPacket)) Then
            Dim xCall As dbPacket = CType(e.Data.GetData(GetType(dbPacket)), dbPacket)
            If xCall IsNot Nothing Then
                If Len(xCall.Id) > 0 Then
                    Select Case xCall.Value("State")
                        Case "RINGING"
                            Me.m_DeviceT.Deflect(xCall.Id, m_DragTarget)
                        Case "CONNECTED"
                            Me.m_DeviceT.SetupTransfer(xCall.Id, m_DragTarget)
                        Case "HELD", "HELDXFER"
                            Me.m_DeviceT.SetupTransfer(xCall.Id, m_DragTarget)
                    End Select
                End If
            End If
        End If

        Exit Sub

Error_Handler:
        Common.DealError(Err.Description & " @ Contacts.DragDrop")
        Resume Next

    End Sub

    Private Sub grdResults_ColumnWidthChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewColumnEventArgs) Handles grdResults.ColumnWidthChanged

        On Error GoTo Error_Handler

        ' Saves the widths under "Contact", the same key InitializeGrid loads them from.
        SetColumnWidths(grdResults, "Contact")

        Exit Sub

Error_Handler:
        Common.DealError(Err.Description & " @ Contacts.grdResults_ColumnWidthChanged")
        Resume Next

    End Sub

End Class
