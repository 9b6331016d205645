' A Windows Forms user control that lists a device's message history in a grid, grouped under bold
' date rows that collapse and expand with the mouse or the Left/Right keys. Initialize attaches
' the device and asks for the first page. Every later reload (page change, search, view switch,
' delete, or a device MESSAGEUPDATE/MESSAGEREMOVE event) goes through NavPage_TextChanged. That
' method snapshots the page, search text and view options, shows a loading row and queues
' GetMessages_Async on the thread pool. The worker marshals its result back with BeginInvoke,
' where a sequence number drops any reply that is not from the newest request, and Redraw then
' rebuilds the rows. Group rows carry a tag with an Open value of "Y" or "N", message rows carry
' their message packet, and the handlers use that Open value to tell the two apart.
Imports System.Threading
Imports UCClient
Imports UCClient.Interfaces

Public Class MessageHistory

    ''' <summary>
    ''' Raised with "Message" and the row's packet when a message row's content is clicked, and with
    ''' "NewMessage" and Nothing when the New button is clicked.
    ''' </summary>
    Public Event DoAction(ByVal sAction As String, ByVal xValues As dbPacket)

    ''' <summary>
    ''' Raised only when the newly selected row is a message row, never for group rows or the
    ''' placeholder row.
    ''' </summary>
    Public Event SelectionChange(ByVal sAction As String, ByVal xValues As dbPacket)

    ''' <summary>
    ''' Semicolon-separated groups of "ColumnName,DisplayIndex,Width", applied by LoadCustom; for
    ''' example "colMsg3,2,150" moves that column to display index 2 at 150 pixels, and a width of
    ''' -1 hides it.
    ''' </summary>
    Public Columns As String = ""

    Private WithEvents m_Device As IDeviceMessaging = Nothing

    Private m_Fields As dbFields = New dbFields()
    ''' <summary>
    ''' The date of the newest group drawn at the top of the grid; the 1999-01-01 value means no
    ''' message date has been drawn yet.
    ''' </summary>
    Private m_TopDate As Date = New Date(1999, 1, 1)
    ''' <summary>
    ''' These four hold the values captured by the last reload, so tsDelete_Click deletes by thread
    ''' or by message to match the rows actually shown.
    ''' </summary>
    Private m_Page As Integer = 0
    Private m_Search As String = ""
    Private m_IsThreads As Boolean = True
    Private m_IsLast As Boolean = True
    ''' <summary>
    ''' Increased on every reload request; a worker result is applied only if it carries the current
    ''' value.
    ''' </summary>
    Private m_LoadSeq As Integer = 0
    ''' <summary>
    ''' Built by Redraw and reused by Messages_Update for the date group rows it inserts.
    ''' </summary>
    Private StyleGroup As DataGridViewCellStyle
    Private StyleNew As DataGridViewCellStyle
    Private m_SingleToolbar As Boolean = False
    ''' <summary>
    ''' Default row heights, raised to 34 and 26 by InitializeGrid in touch mode.
    ''' </summary>
    Private RowHeightGroup As Integer = 28
    Private RowHeightLine As Integer = 22

    Private Delegate Sub Delegate_DeviceEvent(ByVal Packet As dbPacket)
    Public Delegate Sub Delegate_Initialize(ByVal Device As IDevice)

    Public Sub Initialize(ByVal Device As IDevice)
        ' Grid layout, clearing and custom columns run before the device check, so the grid is
        ' prepared even when no device is given.
        On Error GoTo L0 : m_Device = Device
        Call InitializeGrid()                                                                       'Set width and fonts of grid
        grdDevice.Rows.Clear()                                                                      'Clear messages
        tsDelete.Enabled = False
        Call LoadCustom()                                                                           'Load custom styles

        If m_Device Is Nothing Then Exit Sub                                                        'If no device just ignore

        ' Removing first keeps the handler attached exactly once when Initialize runs again, as it
        ' does on each READY event.
        RemoveHandler m_Device.DeviceEvent, AddressOf Device_DeviceEvent
        AddHandler m_Device.DeviceEvent, AddressOf Device_DeviceEvent                               'Listen to device events
        ' Loading has to come after m_Device is set, because NavPage_TextChanged exits while
        ' m_Device is Nothing.
        Call NavPage_TextChanged(Nothing, Nothing)                                                  'Get first page of messages
        Call MessageHistory_Resize(Nothing, Nothing)
        Exit Sub
L0: Call DealError(Err.Description & "  @  MessageHistory.Initialize2") : Resume Next
    End Sub

    Private Sub InitializeGrid()
        On Error GoTo L0

        ' Checking the font size first means widths are doubled only once; after the first pass
        ' the font is already 12, so a later Initialize skips the block. An 80 pixel column
        ' becomes 160.
        If Touch = True AndAlso Font.Size <> 12 Then
            Font = New Font(Font.FontFamily, 12, Font.Style)
            grdDevice.ColumnHeadersHeight = 30
            RowHeightGroup = 34
            RowHeightLine = 26

            Dim Col As DataGridViewColumn
            For Each Col In grdDevice.Columns : Col.Width = Col.Width * 2 : Next
        End If
        ' Each width change in the loop above raises ColumnWidthChanged, which saves widths under
        ' the same "Message" key used here.
        Call GetColumnWidths(grdDevice, "Message")
        Exit Sub
L0: Call DealError(Err.Description & "  @  MessageHistory.InitializeGrid") : Resume Next
    End Sub

    ''' <summary>
    ''' Rebuilds the whole grid from a result packet, inserting a bold group row each time a
    ''' message's local date differs from the previous message's date.
    ''' </summary>
    Private Sub Redraw(ByVal Packet As dbPacket)
        On Error GoTo L0
        'We got new values
        Dim Row As Integer
        Dim GroupDate As Date = New Date(1999, 1, 1)

        'Set styles
        StyleGroup = New DataGridViewCellStyle(grdDevice.DefaultCellStyle)
        StyleGroup.Font = New Font(StyleGroup.Font, FontStyle.Bold)
        StyleGroup.SelectionBackColor = Color.White
        StyleGroup.SelectionForeColor = Color.Black
        StyleGroup.Alignment = DataGridViewContentAlignment.BottomLeft

        StyleNew = New DataGridViewCellStyle(grdDevice.DefaultCellStyle)
        StyleNew.Font = New Font(StyleNew.Font, FontStyle.Italic)
        StyleNew.SelectionBackColor = Color.White
        StyleNew.SelectionForeColor = Color.Black

        grdDevice.Rows.Clear()                                                                      'Clear any existing rows
        tsDelete.Enabled = False

        Dim GrpTime, DspTime, DspMsg As String
        Dim Time As Date
        Dim Msg As dbPacket

        ' Messages_Update compares incoming message dates against this value to decide whether a
        ' new group row is needed above the existing ones; "00:00:00" is the fallback when the
        ' value is missing.
        m_TopDate = CDate(Packet.Value("#1\Sent", "00:00:00")).ToLocalTime.Date                     'Open in Local Time

        If Packet.Count = 0 Then Exit Sub                                                           'NO MESSAGES, I know I *should* show the groups with no items....


        '*****************************************************************************************************************************************
        'Loop through the entity and add items to our grid as we go
        '*****************************************************************************************************************************************
        For Each Msg In Packet.SubPackets
            Time = Nothing                                                                          'Initialize time
            ' A message without a Sent value keeps the default Date, whose date differs from
            ' 1999-01-01, so it still gets its own group row.
            If Len(Msg.Value("Sent")) > 0 Then Time = CDate(Msg.Value("Sent")).ToLocalTime          'Convert to local time

            ' Messages arriving in date order 3 May, 3 May, 2 May produce group 3 May, two rows,
            ' group 2 May, one row.
            If GroupDate <> Time.Date Then                                                          'If we are at a new date
                GrpTime = gTranslate.TranslateDateTime(Time, True)                                  'Insert a group
                Row = grdDevice.Rows.Add(New Object() {My.Resources.TreeOpen, GrpTime})
                grdDevice.Rows(Row).Height = RowHeightGroup
                grdDevice.Rows(Row).DefaultCellStyle = StyleGroup
                grdDevice.Rows(Row).Tag = New dbValues("Open=Y")
                GroupDate = Time.Date
            End If

            'Add a new row
            DspMsg = Msg.Value("Body")

            ' The body is shown as plain text, so the bold, underline and italic markers are
            ' removed.
            DspMsg = Replace(DspMsg, "#BD0#", "")                                                   'Remove basic message styling
            DspMsg = Replace(DspMsg, "#BD1#", "")
            DspMsg = Replace(DspMsg, "#UL0#", "")
            DspMsg = Replace(DspMsg, "#UL1#", "")
            DspMsg = Replace(DspMsg, "#IT0#", "")
            DspMsg = Replace(DspMsg, "#IT1#", "")

            ' The column shows the other party: ReplyAddress first, then the creator, then
            ' Destination, each skipped if empty or equal to the signed-in user's ShortName
            ' (case-insensitive). A message the user created with no ReplyAddress therefore shows
            ' its Destination.
            DspTime = UCase(Msg.Value("ReplyAddress"))
            If Len(DspTime) = 0 Or (Not gSession.User Is Nothing AndAlso UCase(gSession.User.Value("ShortName")) = DspTime) Then
                DspTime = UCase(Msg.Value("CreateUser\ShortName"))
                If Len(DspTime) = 0 Or (Not gSession.User Is Nothing AndAlso UCase(gSession.User.Value("ShortName")) = DspTime) Then
                    DspTime = UCase(Msg.Value("Destination"))
                End If
            End If

            Row = grdDevice.Rows.Add(New Object() {GetPicture("Message16"), DspTime, DspMsg, NiceDateTime(Time.TimeOfDay, False)})
            ' Unread messages use the italic style; the icon is centred because that style
            ' replaces the row's default alignment.
            If IsTrue(Msg.Value("Unread")) = True Then
                grdDevice.Rows(Row).DefaultCellStyle = StyleNew                                     'New, unread 
                grdDevice.Rows(Row).Cells(0).Style.Alignment = DataGridViewContentAlignment.MiddleCenter    'Center the image
            End If
            grdDevice.Rows(Row).Height = RowHeightLine
            ' The message packet in Tag is what the click, selection and delete handlers read
            ' back.
            grdDevice.Rows(Row).Tag = Msg
        Next
        Exit Sub
L0: Call DealError(Err.Description & "  @  MessageHistory.Redraw") : Resume Next
    End Sub

    Private Delegate Sub Delegate_Event(ByVal sCategory As String, ByVal sEvent As String, ByVal xPacket As dbPacket)
    ''' <summary>
    ''' Inserts a newly added message at the top of the first page without reloading. It ignores
    ''' other pages and any event other than "ADD", and moves to the UI thread before touching the
    ''' grid.
    ''' </summary>
    Private Sub Messages_Update(ByVal sCategory As String, ByVal sEvent As String, ByVal xPacket As dbPacket)
        On Error GoTo L0

        If Val(NavPage.Text) <> 1 Then Exit Sub 'If not on the first page then ignore updates
        If sEvent <> "ADD" Then Exit Sub        'If not new message then ignore

        ' The call re-enters this method on the UI thread with the same arguments, then this
        ' thread stops.
        If Me.InvokeRequired = True Then Me.BeginInvoke(New Delegate_Event(AddressOf Messages_Update), New Object() {sCategory, sEvent, xPacket}) : Exit Sub

        Dim xSender As dbPacket = xPacket.SubPacket("Values")                                       'Make a copy of our values
        Dim DspTime As String = ""
        Dim DspMsg As String = ""

        If xSender.Valid = False Then Exit Sub                                                      'Invalid sender

        Dim Style As New DataGridViewCellStyle(grdDevice.DefaultCellStyle)                          'Alternating looks bad with a single grid-item
        Style.ForeColor = Color.White

        Dim Time As Date = CDate(xSender.Value("Sent", "00:00:00")).ToLocalTime                     'We use our local time

        If m_TopDate <> Time.Date Then                                                              'If we are at a new date
            ' With the sentinel date nothing real has been drawn, so the grid only holds the
            ' loading or "no messages" row and is cleared first.
            If m_TopDate = New Date(1999, 1, 1) Then grdDevice.Rows.Clear : tsDelete.Enabled = False    'We're updating a clean list
            grdDevice.Rows.Insert(0, New Object() {My.Resources.TreeOpen, Resources.resBlank, NiceDateTime(Time, True)})

            grdDevice.Rows(0).Height = RowHeightGroup                                                   'Insert a group
            grdDevice.Rows(0).DefaultCellStyle = StyleGroup
            grdDevice.Rows(0).Tag = New dbValues("Open=Y")
            m_TopDate = Time.Date
        End If

        'Add a new row and make it glow
        grdDevice.Rows.Insert(1, New Object() {GetPicture("message16"), "a", "b", "c"})
        ' Index 1 sits just below the top group row at index 0, which is either the group just
        ' inserted or the existing group for the same date.
        grdDevice.Rows(1).Height = RowHeightLine
        grdDevice.Rows(1).Tag = xSender
        ' The fade runs on a pool thread so the UI thread is not blocked by its sleeps.
        ThreadPool.QueueUserWorkItem(AddressOf RowFadeIn, grdDevice.Rows(1))
        Exit Sub
L0: Call DealError(Err.Description & "  @  MessageHistory.ConnectionsUpdate") : Resume Next
    End Sub

    ''' <summary>
    ''' Sends eleven fade steps (0, 10, … 100) to the UI thread, 100 ms apart, about 1.1 seconds in
    ''' all, and stops early if the control is disposed.
    ''' </summary>
    Private Sub RowFadeIn(ByVal state As Object)
        On Error GoTo L0
        Dim i As Integer = 0

        Do
            If Me.IsDisposed = True Then Exit Sub
            Me.BeginInvoke(New Delegate_RowFadeIn2(AddressOf RowFadeIn2), New Object() {i, CType(state, DataGridViewRow)})
            Thread.Sleep(100)
            i = i + 10
        Loop Until i > 100
        Exit Sub
L0: Call DealError(Err.Description & " @ MessageHistory.RowFadeIn") : Resume Next
    End Sub

    Private Delegate Sub Delegate_RowFadeIn2(ByVal iFade As Integer, ByVal Row As DataGridViewRow)
    Private Sub RowFadeIn2(ByVal iFade As Integer, ByVal Row As DataGridViewRow)
        On Error GoTo L0
        'Thread method is giving a variable to this thread method that assigns it back to the new-user Row
        iFade = 255 - (iFade * 2.55)
        ' The step maps to a grey level: step 0 gives 255 (white), step 50 gives 255 − 127.5,
        ' stored as 128, and step 100 gives 0 (black).
        Row.DefaultCellStyle.ForeColor = Color.FromArgb(iFade, iFade, iFade)
        Exit Sub
L0: Call DealError(Err.Description & " @ MessageHistory.RowFadeIn2") : Resume Next
    End Sub

    ''' <summary>
    ''' Any message update or removal reloads the current page; other device events are ignored
    ''' here.
    ''' </summary>
    Private Sub Device_DeviceEvent(ByVal xValues As dbPacket)
        On Error GoTo L0
        Select Case UCase(xValues.Value("Event"))
            Case "MESSAGEUPDATE", "MESSAGEREMOVE"
                If Me.InvokeRequired = True Then Me.BeginInvoke(New Delegate_DeviceEvent(AddressOf Device_DeviceEvent), New Object() {xValues}) : Exit Sub
                Call NavPage_TextChanged(Nothing, Nothing)
            Case Else

        End Select

        Exit Sub
L0: Call DealError(Err.Description & " @ MessageHistory.Device_DeviceEvent") : Resume Next
    End Sub

    ''' <summary>
    ''' Only changes the page text; the TextChanged handler does the loading.
    ''' </summary>
    Private Sub Nav_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles NavRight.Click, NavLeft.Click
        On Error GoTo L0
        If sender.name = "NavLeft" Then
            NavPage.Text = Val(NavPage.Text) - 1
        Else
            NavPage.Text = Val(NavPage.Text) + 1
        End If
        Exit Sub
L0: Call DealError(Err.Description & " @ MessageHistory.Nav_Click") : Resume Next
    End Sub

    ''' <summary>
    ''' The single reload path used by paging, search, view changes, delete and device events.
    ''' </summary>
    Private Sub NavPage_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NavPage.TextChanged
        On Error GoTo L0

        If m_Device Is Nothing = True Then Exit Sub                                    'Initialize will update us when it is ready - otherwise exit

        ' Setting the text to 1 raises TextChanged again, and that second call loads page 1; for
        ' example, NavLeft on page 1 ends up reloading page 1.
        If Val(NavPage.Text) < 1 Then NavPage.Text = 1 : Exit Sub

        ' The worker thread reads copies of these values, not the controls, so they are captured
        ' here on the UI thread before queueing.
        m_Page = Val(NavPage.Text)                                                                  'Set our currently viewing page
        ' An italic search box holds the placeholder prompt, so it counts as no search.
        m_Search = IIf(tsSearch.Font.Italic = True, "", tsSearch.Text)
        m_IsThreads = tsThreads.Checked                                                         'Are we viewing threads or messages?
        m_IsLast = tsShowLast.Checked                                                           'Show first or last message in each thread?

        ' A result with status FAILURE makes GetMessages_Result clear the grid and show a single
        ' row carrying the loading text.
        GetMessages_Result(New dbResult("FAILURE", "", QT("Loading", False, "", "") & "..."))       'Show a 'updating' message

        ' The sequence number travels with the request, and GetMessages_Apply compares it. If
        ' requests 5 and 6 are queued and 5 finishes last, its result is dropped.
        m_LoadSeq = m_LoadSeq + 1
        ThreadPool.QueueUserWorkItem(AddressOf GetMessages_Async, New Object() {m_Page, m_Search, m_IsThreads, m_IsLast, m_LoadSeq})
        Exit Sub
L0: Call DealError(Err.Description & " @ MessageHistory.NavPage_TextChanged") : Resume Next
    End Sub

    ''' <summary>
    ''' Runs on a pool thread using only the snapshot array (page, search, thread view, show last,
    ''' sequence). It fetches through the device, then hands the result to the UI thread unless the
    ''' control has been disposed.
    ''' </summary>
    Private Sub GetMessages_Async(ByVal state As Object)
        On Error GoTo L0
        Dim res As New dbResult
        Dim Filter As New dbFilter
        Dim Args() As Object = CType(state, Object())
        Dim Page As Integer = CInt(Args(0))
        Dim Search As String = CStr(Args(1))

        ' A search text matches the body with LIKE; with no text the filter asks for all messages.
        If Len(Search) > 0 Then
            Filter.Value("Body") = Search                                                           'search only the body
            Filter.SubPacket("Body").Attribute("Operator") = "LIKE"
        Else
            Filter.Value("All") = "1"
        End If

        ' Thread view passes -50 when showing the last message of each thread and 50 otherwise;
        ' GoTo 20 skips the plain message call, which always passes -50.
        If CBool(Args(2)) = True Then res = m_Device.GetThreads(Filter, IIf(CBool(Args(3)) = True, -50, 50), Page) : GoTo 20     'Get max messages per page
        res = m_Device.GetMessages(Filter, -50, Page)                                               'Get 50 most recent messages

20:     If Me.IsDisposed = False Then Me.BeginInvoke(New Delegate_GetMessages_Apply(AddressOf GetMessages_Apply), New Object() {res, Args(4)})
        Exit Sub
L0: Call DealError(Err.Description & " @ MessageHistory.GetMessages_Async") : Resume Next
    End Sub
    Private Delegate Sub Delegate_GetMessages_Apply(ByVal res As dbResult, ByVal iSeq As Integer)
    ''' <summary>
    ''' Runs on the UI thread, so reading m_LoadSeq here cannot race with NavPage_TextChanged.
    ''' </summary>
    Private Sub GetMessages_Apply(ByVal res As dbResult, ByVal iSeq As Integer)
        If iSeq = m_LoadSeq Then Call GetMessages_Result(res)
    End Sub
    Private Delegate Sub Delegate_GetMessages_Result(ByVal res As dbResult)
    ''' <summary>
    ''' A successful result with entities is drawn by Redraw. Anything else, including the loading
    ''' and "no messages" cases, becomes one 40 pixel row whose message cell holds the result's
    ''' error text.
    ''' </summary>
    Private Sub GetMessages_Result(ByVal res As dbResult)
        On Error GoTo L0
        Dim rw As Integer

        If res.Success = True Then
            If res.Entities.Count > 0 Then
                'Create our grid 
                Call Redraw(res.Entities.Packet)
                Exit Sub
            End If
            ' An empty but successful load sets the description to the "No messages to display"
            ' text before falling through to the single-row display.
            res.Packet.Value("Description") = QT("No messages to display", False, "", "")
        End If

        grdDevice.Rows.Clear()
        tsDelete.Enabled = False
        rw = grdDevice.Rows.Add(New Object() {Resources.resBlank, "", res.ErrorText})
        grdDevice.Rows(rw).Height = 40
        grdDevice.Rows(rw).DefaultCellStyle.SelectionBackColor = Color.White
        ' A Nothing tag makes the click, selection and delete handlers ignore this row.
        grdDevice.Rows(rw).Tag = Nothing
        Exit Sub
L0: Call DealError(Err.Description & " @ MessageHistory.GetMessages_Async") : Resume Next
    End Sub

    ''' <summary>
    ''' Detaching stops device events from reaching this control after it is disposed.
    ''' </summary>
    Private Sub MessageHistory_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        On Error GoTo L0

        If m_Device Is Nothing = False Then
            RemoveHandler m_Device.DeviceEvent, AddressOf Device_DeviceEvent
            m_Device = Nothing
        End If
        Exit Sub
L0: Call DealError(Err.Description & "  @  MessageHistory_Disposed") : Resume Next
    End Sub

    ''' <summary>
    ''' A left click on the icon column toggles a group row and shows or hides the rows under it. A
    ''' right click first selects the row.
    ''' </summary>
    Private Sub Grid_CellMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles grdDevice.CellMouseClick
        On Error GoTo L0
        If e.RowIndex < 0 Then Exit Sub

        Dim Values As dbPacket = grdDevice.Rows(e.RowIndex).Tag
        Dim bOpen As Boolean

        If e.Button = Windows.Forms.MouseButtons.Left Then
            If e.ColumnIndex = 0 Then
                If Values Is Nothing Then Exit Sub
                ' The highlighted "Hi" images are used because the pointer is over the cell when
                ' it is clicked; message packets have no Open value and exit through the Else
                ' branch.
                If Values.Value("Open") = "Y" Then                                                          'Close the group
                    grdDevice.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = My.Resources.TreeClosedHi
                    Values.Value("Open") = "N"
                    bOpen = False
                ElseIf Values.Value("Open") = "N" Then                                                      'Open the group
                    grdDevice.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = My.Resources.TreeOpenHi
                    Values.Value("Open") = "Y"
                    bOpen = True
                Else
                    Exit Sub
                End If
                ' Passes the row after the group row, where GridRowsOpenClose starts.
                Call GridRowsOpenClose(grdDevice, e.RowIndex + 1, bOpen)                                    'Open/closed all sub-tasks too
            End If

        ElseIf e.Button = Windows.Forms.MouseButtons.Right Then
            '-------------------------------------------------------------
            'Make sure our row is selected - even on a Right-Click
            '-------------------------------------------------------------
            grdDevice.Rows(e.RowIndex).Selected = True
            Dim MenuPosition As Rectangle = grdDevice.GetCellDisplayRectangle(e.ColumnIndex, e.RowIndex, True)

        End If
        Exit Sub
L0: Call DealError(Err.Description & " @ MessageHistory.Grid_CellMouseClick") : Resume Next
    End Sub

    ''' <summary>
    ''' Swaps the group icon for its highlighted version while the pointer is over it;
    ''' Grid_CellMouseLeave restores the plain one.
    ''' </summary>
    Private Sub Grid_CellMouseEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdDevice.CellMouseEnter
        On Error GoTo L0
        If e.RowIndex < 0 Then Exit Sub
        Dim Values As dbPacket = grdDevice.Rows(e.RowIndex).Tag

        If e.ColumnIndex = 0 Then
            If Values Is Nothing Then Exit Sub
            If Values.Value("Open") = "Y" Then
                grdDevice.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = My.Resources.TreeOpenHi
            ElseIf Values.Value("Open") = "N" Then
                grdDevice.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = My.Resources.TreeClosedHi
            End If
        End If
        Exit Sub
L0: Call DealError(Err.Description & "  @  Grid_CellMouseEnter") : Resume Next
    End Sub

    Private Sub Grid_CellMouseLeave(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdDevice.CellMouseLeave
        On Error GoTo L0
        If e.RowIndex < 0 Then Exit Sub
        Dim Values As dbPacket = grdDevice.Rows(e.RowIndex).Tag

        If Values Is Nothing Then Exit Sub
        If e.ColumnIndex = 0 Then
            If Values.Value("Open") = "Y" Then
                grdDevice.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = My.Resources.TreeOpen
            ElseIf Values.Value("Open") = "N" Then
                grdDevice.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = My.Resources.TreeClosed
            End If
        End If
        Exit Sub
L0: Call DealError(Err.Description & "  @  Grid_CellMouseLeave") : Resume Next
    End Sub

    ''' <summary>
    ''' Translates the control and its two strips, then builds the combined From/To header.
    ''' </summary>
    Public Sub Translate()
        On Error GoTo L0
        Call UCClientUi.Translate(Me)
        Call UCClientUi.Translate(Toolbar)
        Call UCClientUi.Translate(Navigation)
        colMsg3.HeaderText = UCClientUi.Translate("From", False, "", "") & "/" & UCClientUi.Translate("To", False, "", "")
        ' Translates whatever the search box holds, which is the placeholder prompt while it is in
        ' italic.
        tsSearch.Text = UCClientUi.Translate(tsSearch.Text, False, "", "")
        Exit Sub
L0: Call DealError(Err.Description & "  @  MessageHistory.Translate") : Resume Next
    End Sub

    ''' <summary>
    ''' Applies the Columns string to the grid. A width of -1 hides the column, -2 shows it, and any
    ''' other width is used with a floor of 10 pixels, so "colX,0,5" gives width 10.
    ''' </summary>
    Public Sub LoadCustom()
        On Error GoTo L0

        Dim Field As DataGridViewColumn
        Dim Parts() As String
        For Each Group As String In Columns.Split(";")
            If Len(Group) = 0 Then Continue For
            Parts = Group.Split(",")
            Field = grdDevice.Columns(Parts(0))                                                     'Names are ALWAYS in english
            If Field Is Nothing = True Then Continue For
            If Val(Parts(2)) = -1 Then
                Field.Visible = False
            ElseIf Val(Parts(2)) = -2 Then
                Field.Visible = True
            Else
                Field.Width = Math.Max(Val(Parts(2)), 10)
            End If
            ' Only positive display indexes are applied, so 0 leaves the column where it is.
            If Val(Parts(1)) > 0 Then Field.DisplayIndex = Val(Parts(1))
        Next
        Exit Sub
L0: Call DealError(Err.Description & " @ MessageHistory.LoadCustom") : Resume Next
    End Sub

    ''' <summary>
    ''' Only message rows open a message: placeholder rows have no tag, and group rows have an Open
    ''' value.
    ''' </summary>
    Private Sub grdDevice_CellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdDevice.CellContentClick
        On Error GoTo L0
        If e.RowIndex < 0 Then Exit Sub
        Dim Values As dbPacket = grdDevice.Rows(e.RowIndex).Tag

        If Values Is Nothing = True Then Exit Sub
        If Values.Valid = False Then Exit Sub                                                       'If not data packet, we are done
        If Len(Values.Value("Open")) > 0 Then Exit Sub                                              'Ignore opens

        RaiseEvent DoAction("Message", Values)                                                       'Open message in new window
        Exit Sub
L0: Call DealError(Err.Description & " @ MessageHistory.grdDevice_CellContentClick") : Resume Next
    End Sub

    Private Sub tsNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsNew.Click
        On Error GoTo L0
        RaiseEvent DoAction("NewMessage", Nothing)
        Exit Sub
L0: Call DealError(Err.Description & " @ MessageHistory.tsNew_Click") : Resume Next
    End Sub

    ''' <summary>
    ''' Keeps each pair exclusive by setting the partner to the opposite of the clicked item's
    ''' Checked value: threads versus messages, first versus last.
    ''' </summary>
    Private Sub ViewToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsThreads.Click, tsMessages.Click, tsShowFirst.Click, tsShowLast.Click
        On Error GoTo L0
        Select Case UCase(sender.name)
            Case "TSTHREADS" : tsMessages.Checked = Not tsThreads.Checked
            Case "TSMESSAGES" : tsThreads.Checked = Not tsMessages.Checked
            Case "TSSHOWFIRST" : tsShowLast.Checked = Not tsShowFirst.Checked
            Case "TSSHOWLAST" : tsShowFirst.Checked = Not tsShowLast.Checked
        End Select

        ' First/last only affects the thread query, so the Show submenu is enabled only in thread
        ' view.
        ShowToolStripMenuItem.Enabled = tsThreads.Checked
        Call NavPage_TextChanged(Nothing, Nothing)
        Exit Sub
L0: Call DealError(Err.Description & " @ MessageHistory.ViewToolStripMenuItem_Click") : Resume Next
    End Sub

    Private Sub MessageHistory_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        On Error GoTo L0
        tsNew.Image = libBranding.GetBrandingImage("NewMessage16")
        tsDelete.Image = libBranding.GetBrandingImage("Delete16")
        tsSearch.Image = libBranding.GetBrandingImage("Search16")
        tsView.Image = libBranding.GetBrandingImage("PresenceView16")
        tsSearchButton.Image = libBranding.GetBrandingImage("Search16")
        Exit Sub
L0: Call DealError(Err.Description & " @ MessageHistory.Load") : Resume Next
    End Sub

    ''' <summary>
    ''' Fills the control below the grid's top, above the navigation strip.
    ''' </summary>
    Private Sub MessageHistory_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        On Error GoTo L0

        grdDevice.Size = New Size(Me.Width, Me.Height - grdDevice.Top - Navigation.Height)

        Toolbar.Width = Me.Width

        If m_SingleToolbar = True Then
            tsSearch.Width = 100
        Else
            ' In a 400 pixel wide control with a 60 pixel New button, the search box gets 260
            ' pixels.
            tsSearch.Width = Me.Width - tsNew.Width - 80
        End If
        ' tsBlank takes the width of the search box plus its button, so hiding the search through
        ' SearchVisible keeps the same space.
        tsBlank.Width = tsSearch.Width + tsSearchButton.Width

        Exit Sub
L0: Call DealError(Err.Description & " @ MessageHistory.Resize") : Resume Next
    End Sub

    Private Sub tsSearchButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsSearchButton.Click
        On Error GoTo L0
        Call NavPage_TextChanged(Nothing, Nothing)
        Exit Sub
L0: Call DealError(Err.Description & " @ MessageHistory.tsSearchButton_Click") : Resume Next
    End Sub

    Private Sub tsSearch_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsSearch.Enter
        On Error GoTo L0
        ' Entering the placeholder switches the box to normal text and empties it, so typing
        ' starts clean.
        If tsSearch.Font.Italic = True Then tsSearch.Font = New Font(tsSearch.Font, FontStyle.Regular) : tsSearch.ForeColor = Color.Black : tsSearch.Text = ""
        Exit Sub
L0: Call DealError(Err.Description & "  @  PresenceList.tsSearch_Enter") : Resume Next
    End Sub

    Private Sub tsSearch_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsSearch.Leave
        On Error GoTo L0
        ' An empty box reverts to the italic grey prompt, which NavPage_TextChanged reads as no
        ' search.
        If Len(tsSearch.Text) = 0 Then tsSearch.Font = New Font(tsSearch.Font, FontStyle.Italic) : tsSearch.ForeColor = Color.LightGray : tsSearch.Text = UCClientUi.Translate("(Enter search text)", False, "", "")
        Exit Sub
L0: Call DealError(Err.Description & "  @  PresenceList.tsSearch_Leave") : Resume Next
    End Sub

    Private Sub tsSearch_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles tsSearch.KeyPress
        On Error GoTo L0
        ' Pressing Enter runs the search, and marking the key handled stops it from being
        ' processed further.
        If e.KeyChar = Chr(13) Then Call tsSearchButton_Click(Nothing, Nothing) : e.Handled = True
        Exit Sub
L0: Call DealError(Err.Description & "  @  PresenceList.tsSearchOrGrid_KeyPress") : Resume Next
    End Sub

    ''' <summary>
    ''' Deletes the selected message row, or its whole thread in thread view, through a direct
    ''' device call, then reloads.
    ''' </summary>
    Private Sub tsDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsDelete.Click
        'NOTE: Do Not add the Messages_Update here - we may have ACTIVITY on this thread and want it to remain visible

        On Error GoTo L0
        If grdDevice.SelectedRows.Count = 0 Then Exit Sub
        If grdDevice.SelectedRows(0).Index < 0 Then Exit Sub

        Dim Values As dbPacket = grdDevice.SelectedRows(0).Tag
        Dim res As dbResult

        If Values Is Nothing = True Then Exit Sub
        If Values.Valid = False Then Exit Sub                                                       'If not data packet, we are done
        If Len(Values.Value("Open")) > 0 Then Exit Sub                                              'Ignore opens

        ' Uses the view captured at the last load, so a thread row is deleted by its
        ' ThreadMessageId and a message row by its own Id.
        If m_IsThreads = True Then
            res = m_Device.Delete("THREAD", Values.Value("ThreadMessageId"))
        Else
            res = m_Device.Delete("MESSAGE", Values.Id)
        End If
        If Not res.Success Then MsgBox(res.ErrorText, MsgBoxStyle.Exclamation)
        Call NavPage_TextChanged(Nothing, Nothing)
        tsDelete.Enabled = False
        Exit Sub
L0: Call DealError(Err.Description & " @ MessageHistory.tsDelete_Click") : Resume Next
    End Sub

    ''' <summary>
    ''' Handle of the grid, used by MoveUpDown to send it keystrokes.
    ''' </summary>
    Public ReadOnly Property GridHandle() As IntPtr
        Get
            Return grdDevice.Handle
        End Get
    End Property

    ''' <summary>
    ''' Delete stays disabled for group rows, for the placeholder row and for no selection.
    ''' </summary>
    Private Sub grdDevice_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles grdDevice.SelectionChanged
        On Error GoTo L0

        tsDelete.Enabled = False

        If grdDevice.SelectedRows.Count = 0 Then Exit Sub
        Dim Values As dbPacket = grdDevice.SelectedRows(0).Tag

        If Values Is Nothing = True Then Exit Sub
        tsDelete.Enabled = (Len(Values.Value("Open")) = 0)                                          'Can be removed only if not a group row
        If tsDelete.Enabled = True Then RaiseEvent SelectionChange("Message", Values)
        Exit Sub
L0: Call DealError(Err.Description & " @ MessageHistory.grdDevice_SelectionChanged") : Resume Next
    End Sub

    ''' <summary>
    ''' On READY, the device is re-attached and the list reloaded on the UI thread.
    ''' </summary>
    Private Sub m_Device_DeviceEvent(ByVal Packet As dbPacket) Handles m_Device.DeviceEvent
        On Error GoTo L0

        Select Case UCase(Packet.Value("Event"))
            Case "READY"

                'We HAVE to do this because we detach from successful connect events BEFORE they succeed
                Me.BeginInvoke(New Delegate_Initialize(AddressOf Initialize), New Object() {m_Device})

        End Select
        Exit Sub
L0: Call DealError(Err.Description & " @ MessageHistory.m_Device_DeviceEvent") : Resume Next
    End Sub


    ''' <summary>
    ''' Left collapses and Right expands the selected group row; every other key, and any non-group
    ''' row, is ignored.
    ''' </summary>
    Private Sub grdDevice_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles grdDevice.KeyUp
        On Error GoTo L0
        Dim Grid As DataGridView = sender
        Dim bOpen As Boolean = Nothing

        ' Left and Right fall through to the code below; Up and all other keys leave at once.
        Select Case e.KeyCode
            Case Keys.Left
            Case Keys.Up : Exit Sub
            Case Keys.Right
            Case Else : Exit Sub
        End Select

        If sender.SelectedRows.Count = 0 Then Exit Sub
        Dim values As dbPacket = Grid.SelectedRows(0).Tag
        If values Is Nothing = True Then Exit Sub
        If Len(values.Value("Open")) = 0 Then Exit Sub                                                  'If not a group then ignore keystroke


        If e.KeyCode = Keys.Left Then
            Grid.SelectedRows(0).Cells(0).Value = My.Resources.TreeClosed
            values.Value("Open") = "N"
            bOpen = False
        Else
            Grid.SelectedRows(0).Cells(0).Value = My.Resources.TreeOpen
            values.Value("Open") = "Y"
            bOpen = True
        End If
        ' Starts at the row after the group, as the mouse handler does.
        Call GridRowsOpenClose(Grid, Grid.SelectedRows(0).Index + 1, bOpen)                             '(Grid, Index, Open)
        Exit Sub
L0: Call DealError(Err.Description & " @ MessageHistory.grdDevice_KeyUp") : Resume Next
    End Sub

    ''' <summary>
    ''' Hiding the search shows tsBlank in its place.
    ''' </summary>
    Public Property SearchVisible() As Boolean
        Get
            Return tsSearch.Visible
        End Get
        Set(ByVal value As Boolean)
            tsSearch.Visible = value
            tsSearchButton.Visible = value
            tsBlank.Visible = Not value
        End Set
    End Property

    ''' <summary>
    ''' When True, hides the control's own toolbar and moves tsNew, tsDelete, tsSearch,
    ''' tsSearchButton and tsBlank onto the navigation strip, letting the grid start at the top.
    ''' </summary>
    Public Property SingleToolbar() As Boolean
        Get
            SingleToolbar = m_SingleToolbar
        End Get
        Set(ByVal value As Boolean)
            Toolbar.Visible = Not value                                                                                   'Hide/Show our own toolbar
            m_SingleToolbar = value
            Dim ParentToolbar As ToolStrip

            If value = True Then
                ParentToolbar = Navigation
                Navigation.Height = 31
                grdDevice.Top = 0
                grdDevice.Height = Me.Height - Navigation.Height
            Else
                ParentToolbar = Toolbar
                Toolbar.Height = 25
                grdDevice.Top = Toolbar.Bottom
                grdDevice.Height = Me.Height - Navigation.Height - Toolbar.Height
            End If
            ' Setting Owner moves each item onto the chosen strip.
            Me.tsNew.Owner = ParentToolbar
            Me.tsDelete.Owner = ParentToolbar
            Me.tsSearch.Owner = ParentToolbar
            Me.tsSearchButton.Owner = ParentToolbar
            Me.tsBlank.Owner = ParentToolbar

            ' Resize recalculates the grid and search box sizes for the new strip.
            Call MessageHistory_Resize(Nothing, Nothing)                                                                      'Fix layout
        End Set
    End Property

    ''' <summary>
    ''' Sets the box to normal text first so the new text is not read as the placeholder. The Leave
    ''' call then restores the placeholder if sText is empty, and the search runs either way.
    ''' </summary>
    Public Sub DoSearch(ByVal sText As String)
        On Error GoTo L0
        Me.tsSearch.ForeColor = Color.Black
        Me.tsSearch.Font = New Font(tsSearch.Font, FontStyle.Regular)
        Me.tsSearch.Text = sText
        Call tsSearch_Leave(Nothing, Nothing)
        Call tsSearchButton_Click(Nothing, Nothing)
        Exit Sub
L0: Call DealError(Err.Description & " @ MessageHistory.DoSearch") : Resume Next
    End Sub

    ''' <summary>
    ''' Returns the word of the selected row's message that begins where sStart first occurs,
    ''' compared without case, or an empty string when nothing is selected.
    ''' </summary>
    Public Function GetSuggestionText(ByVal sStart As String) As String
        On Error GoTo L0

        If grdDevice.SelectedRows.Count = 0 Then Return ""

        'Return the word of the message that starts with what the user is typing
        Dim sTemp As String = grdDevice.SelectedRows(0).Cells(2).Value                                                                              'Our message column
        ' Appending sStart makes InStr always find a position; a match beyond the real text yields
        ' an empty string. With "call me later" and "la", position 9 gives "later".
        sTemp = Mid$(sTemp, InStr(sTemp & sStart, sStart, vbTextCompare))                                                                           'Property is being typed (may be empty if from list)
        ' Cuts at the first space; appending a space lets the last word be returned whole, as
        ' "later" is.
        sTemp = Strings.Left(sTemp, InStr(sTemp & " ", " ") - 1)                                                                                    'Strip off the rest of the characters
        Return sTemp
L0: Call DealError(Err.Description & " @ MessageHistory.GetSuggestionText") : Resume Next
    End Function
    Public Function GetSuggestionTel() As String
        On Error GoTo L0

        If grdDevice.SelectedRows.Count = 0 Then Return ""

        Return ""
L0: Call DealError(Err.Description & " @ MessageHistory.GetSuggestionTel") : Resume Next
    End Function

    ''' <summary>
    ''' Moves the grid selection by sending it a key down and key up for the given key code.
    ''' </summary>
    Public Sub MoveUpDown(ByVal kUpDown As Integer, ByVal e As System.Windows.Forms.KeyEventArgs)
        On Error GoTo L0
        Dim lParam As Integer = 0
        Win32.SendMessage(GridHandle, WM_KEYDOWN, kUpDown, lParam)
        ' In a WM_KEYUP lParam, bit 30 is the previous key state and bit 31 the transition state,
        ' both set for a release; &HC0000000 is an Integer literal, so the sum fits lParam.
        Win32.SendMessage(GridHandle, WM_KEYUP, kUpDown, lParam + &HC0000000)   'Set the 2 top bits to make interface lose focus
        Exit Sub
L0: Call DealError(Err.Description & " @ MessageHistory.MoveUpDown") : Resume Next
    End Sub


    ''' <summary>
    ''' Each column width change is saved under the "Message" key that InitializeGrid reads back.
    ''' </summary>
    Private Sub grdDevice_ColumnWidthChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewColumnEventArgs) Handles grdDevice.ColumnWidthChanged
        On Error GoTo L0
        Call SetColumnWidths(grdDevice, "Message")
        Exit Sub
L0: Call DealError(Err.Description & " @ MessageHistory.grdDevice_ColumnWidthChanged") : Resume Next
    End Sub

End Class
