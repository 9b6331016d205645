' Shows a user's chat history in a grid, either as chat threads or as individual messages, grouped
' under collapsible date header rows. A page change, search, view switch or device chat event
' starts a load: NavPage_TextChanged copies the toolbar state into fields, and a thread-pool
' worker reads them and calls the device. The result is marshalled back to the UI thread, where
' only the newest load is drawn. Header rows carry an "Open" flag in their Tag and message rows
' carry their packet, and every click, key and selection handler uses that difference to decide
' what to do.
Imports System.Threading
Imports UCClient
Partial Public Class MessageHistory3

    ''' <summary>
    ''' Raised with "Chat" and the chosen thread's id when a message row's content is clicked, and
    ''' with "NewChat" and no values from the New button.
    ''' </summary>
    Public Event DoAction(ByVal sAction As String, ByVal xValues As dbPacket)
    ''' <summary>
    ''' Raised with "Message" and the row's packet only when a message row, not a date header,
    ''' becomes selected.
    ''' </summary>
    Public Shadows Event SelectionChange(ByVal sAction As String, ByVal xValues As dbPacket)
    ''' <summary>
    ''' Saved column layout read by LoadCustom, as ";"-separated entries of the form
    ''' "columnName,displayIndex,width".
    ''' </summary>
    Public Columns As String = ""

    ''' <summary>
    ''' Declared WithEvents, so assigning it also connects m_Device_DeviceEvent through its Handles
    ''' clause.
    ''' </summary>
    Private WithEvents m_Device As Interfaces.IDeviceChat = Nothing
    Private m_Fields As New dbFields
    ''' <summary>
    ''' Local date of the newest group header. The literal value marks "nothing drawn yet", and
    ''' Messages_Update checks for it before clearing the grid.
    ''' </summary>
    Private m_TopDate As Date = #1/1/1999#
    ''' <summary>
    ''' m_Page, m_Search, m_IsThreads and m_IsLast are copied from the toolbar on the UI thread
    ''' before each load, because the worker thread reads them instead of the controls.
    ''' </summary>
    Private m_Page As Integer = 0
    Private m_Search As String = ""
    Private m_IsThreads As Boolean = True
    Private m_IsLast As Boolean = True
    ''' <summary>
    ''' Goes up by one for each load that starts, so results from an older, slower load can be
    ''' recognised and dropped.
    ''' </summary>
    Private m_LoadId As Integer = 0
    ''' <summary>
    ''' Built in Redraw: bold for date headers and italic for threads with unseen activity.
    ''' </summary>
    Private StyleGroup, StyleNew As DataGridViewCellStyle
    Private m_SingleToolbar As Boolean = False
    ''' <summary>
    ''' Heights of header and message rows; InitializeGrid raises both in touch mode.
    ''' </summary>
    Private RowHeightGroup As Integer = 28
    Private RowHeightLine As Integer = 22

    Private Delegate Sub Delegate_GetMessages_Result(ByVal res As dbResult)
    ''' <summary>
    ''' Delegates used with BeginInvoke to run work on the control's UI thread from worker threads
    ''' or device callbacks.
    ''' </summary>
    Private Delegate Sub Delegate_GetMessages_Latest(ByVal iLoad As Integer, ByVal res As dbResult)
    Public Delegate Sub Delegate_Initialize(ByVal Device As Interfaces.IDevice)
    Private Delegate Sub Delegate_RowFadeIn2(ByVal iFade As Integer, ByVal Row As DataGridViewRow)

    Private Delegate Sub Delegate_DeviceEvent(ByVal Packet As dbPacket)

    '----------------------------------------------------------------------------------
    Public Sub Initialize(ByVal Device As Interfaces.IDevice)
        '----------------------------------------------------------------------------------
        On Error GoTo L0 : GoTo L1
' In this error pattern a runtime error jumps to L0, is reported through DealError, and then
' Resume Next continues with the statement after the one that failed, so the routine does not
' stop.
L0:     DealError(Err.Description & "  @  MessageHistory3.Initialize2") : Resume Next
L1:
        '----------------------------------------------------------------------------------
        m_Device = Device

        ' The grid is set up and emptied before the device check, so a control handed no device
        ' still shows an empty, consistent grid.
        InitializeGrid()

        grdDevice.Rows.Clear()
        tsDelete.Enabled = False
        LoadCustom()

        If m_Device Is Nothing Then Return
        ' Removing the handler before adding it keeps one subscription even when Initialize runs
        ' again after each READY or chat event.
        RemoveHandler m_Device.DeviceEvent, AddressOf Device_DeviceEvent
        AddHandler m_Device.DeviceEvent, AddressOf Device_DeviceEvent
        ' Starts the first load for the page number currently in NavPage.
        NavPage_TextChanged(Nothing, Nothing)

        ' Sizes the grid and toolbar once, since no Resize event may have fired yet.
        MessageHistory_Resize(Nothing, Nothing)

    End Sub

    Private Sub InitializeGrid()
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & "  @  MessageHistory3.InitializeGrid") : Resume Next
L1:
        ' Checking the font size makes the touch enlargement happen only once; a second Initialize
        ' would otherwise double the column widths again.
        If UCClientUi.Touch AndAlso Me.Font.Size <> 12 Then
            Me.Font = New System.Drawing.Font(Me.Font.FontFamily, 12, Me.Font.Style)
            grdDevice.ColumnHeadersHeight = 30
            RowHeightGroup = 34
            RowHeightLine = 26
            Dim col As DataGridViewColumn
            For Each col In grdDevice.Columns
                col.Width = col.Width * 2
            Next
        End If

        ' Restores column widths saved under the "Message" key, which grdDevice_ColumnWidthChanged
        ' keeps up to date.
        UCClientUi.GetColumnWidths(grdDevice, "Message")

    End Sub

    ''' <summary>
    ''' Rebuilds the whole grid from a list packet. It inserts a date header row each time a
    ''' sub-packet's local date differs from the previous one, followed by one row per sub-packet.
    ''' </summary>
    Private Sub Redraw(ByVal Packet As dbPacket)
        '-----------------------------------------------------------------------------------------
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & "  @  MessageHistory3.Redraw") : Resume Next
L1:
        '-----------------------------------------------------------------------------------------
        Dim xPacket As dbPacket, sBody As String, dDate As New Date(630507456000000000)
        Dim r As Integer, sImage As String, img As Image, sPhoto As String, sCap As String
        Dim dSync As Date, dSyncLocal As Date, msg As String

        msg = UCClientUi.QT("Group message", False, "", "")

        ' The styles are rebuilt on each redraw so they copy the grid's current default style,
        ' which includes the touch-mode font.
        StyleGroup = New DataGridViewCellStyle(grdDevice.DefaultCellStyle)
        StyleGroup.Font = New Font(StyleGroup.Font, FontStyle.Bold)
        StyleGroup.SelectionBackColor = Color.White
        StyleGroup.SelectionForeColor = Color.Black
        StyleGroup.Alignment = DataGridViewContentAlignment.BottomLeft

        StyleNew = New DataGridViewCellStyle(grdDevice.DefaultCellStyle)
        StyleNew.Font = New Font(StyleNew.Font, FontStyle.Italic)

        grdDevice.Rows.Clear()
        tsDelete.Enabled = False

        ' m_TopDate is taken from the "#1\SyncTime" value, defaulting to midnight, so that
        ' Messages_Update can later tell whether a new entry needs its own date header.
        m_TopDate = CDate(Packet.Value("#1\SyncTime", "00:00:00")).ToLocalTime.Date
        ' Empty lists stop here, after the grid has already been cleared.
        If Packet.Count = 0 Then Return

        For Each xPacket In Packet.SubPackets
            ' Entries without a SyncTime keep the default date, so they are grouped under one
            ' header of their own.
            dSyncLocal = Nothing
            If Len(xPacket.Value("SyncTime")) > 0 Then dSyncLocal = CDate(xPacket.Value("SyncTime")).ToLocalTime
            ' Example: entries at 09:00 and 17:00 on one local day, then 08:00 on the next day,
            ' give header, row, row, header, row.
            If dDate <> dSyncLocal.Date Then
                sCap = UCClientUi.gTranslate.TranslateDateTime(dSyncLocal, True)
                r = grdDevice.Rows.Add(My.Resources.TreeOpen, sCap)
                grdDevice.Rows(r).Height = RowHeightGroup
                grdDevice.Rows(r).DefaultCellStyle = StyleGroup
                ' A Tag with Open=Y marks a header row as expanded. Message rows have no Open
                ' value, and the click, key, delete and selection handlers rely on that.
                grdDevice.Rows(r).Tag = New dbValues("Open=Y")
                dDate = dSyncLocal.Date
            End If

            ' The other user's photo and name are preferred; the thread's own photo and body are
            ' the fallbacks.
            sPhoto = CStr(xPacket.Value("OtherUser\Photo", xPacket.Value("ThreadChat\Photo")))
            sBody = CStr(xPacket.Value("OtherUser\Name", xPacket.Value("ThreadChat\Body")))

            img = Nothing
            If Len(sPhoto) > 0 Then img = m_Device.GetPicture("Photo.16", sPhoto)
            ' The generic message icon is used when there is no photo or the device returns no
            ' picture for it.
            If img Is Nothing Then img = Resources.GetPicture("Message16")

            r = grdDevice.Rows.Add(img, sBody, xPacket.Value("LastMessage"), Common.NiceDateTime(dSyncLocal.TimeOfDay, False))
            ' Italic marks a thread whose ThreadChat\SyncTime is later than its own SyncTime.
            ' Example: 10:00:00 against 10:00:05 gives a difference of 5 seconds, so the row is
            ' styled as new.
            If DateDiff(DateInterval.Second, CDate(xPacket.Value("SyncTime", Date.MinValue)), CDate(xPacket.Value("ThreadChat\SyncTime", Date.MinValue))) > 0 Then
                grdDevice.Rows(r).DefaultCellStyle = StyleNew
                ' Centres the image cell of italic rows.
                grdDevice.Rows(r).Cells(0).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            End If
            grdDevice.Rows(r).Height = RowHeightLine
            ' The row keeps its packet so that later clicks, deletes and selections can read ids
            ' from it.
            grdDevice.Rows(r).Tag = xPacket
        Next
    End Sub

    Private Delegate Sub Delegate_Event(ByVal sCategory As String, ByVal sEvent As String, ByVal xPacket As dbPacket)
    ''' <summary>
    ''' Inserts a newly added entry at the top of page 1 without a full reload, adding a date header
    ''' first when the entry falls on a new local date.
    ''' </summary>
    Private Sub Messages_Update(ByVal sCategory As String, ByVal sEvent As String, ByVal xPacket As dbPacket)
        '------------------------------------------------------------------------------------------------
        'ROUTINE STARTS HERE!
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & "  @  MessageHistory3.ConnectionsUpdate") : Resume Next
L1:
        '------------------------------------------------------------------------------------------------
        If Val(NavPage.Text) <> 1 Then Return
        If sEvent <> "ADD" Then Return
        ' Called from another thread, it re-queues itself on the UI thread with the same arguments
        ' and returns.
        If Me.InvokeRequired Then Me.BeginInvoke(New Delegate_Event(AddressOf Messages_Update), sCategory, sEvent, xPacket) : Return

        Dim xTopPacket As dbPacket
        xTopPacket = xPacket.SubPacket("Values", False)
        Dim sOtherUser As String = "", sOtherUserId As String = "", img As Image, xStyle As DataGridViewCellStyle
        Dim dSync As Date, dSyncLocal As Date

        If Not xTopPacket.Valid Then Return

        xStyle = New DataGridViewCellStyle(grdDevice.DefaultCellStyle)
        xStyle.ForeColor = Color.White

        dSync = CDate(xTopPacket.Value("SyncTime", "00:00:00"))
        dSyncLocal = dSync.ToLocalTime
        If m_TopDate <> dSyncLocal.Date Then
            ' While m_TopDate still holds its initial value nothing real has been drawn, so the
            ' placeholder row is cleared before the first header is added.
            If m_TopDate = #1/1/1999# Then
                grdDevice.Rows.Clear()
                tsDelete.Enabled = False
            End If
            grdDevice.Rows.Insert(0, My.Resources.TreeOpen, Resources.resBlank, Common.NiceDateTime(dSyncLocal, True))
            grdDevice.Rows(0).Height = RowHeightGroup
            grdDevice.Rows(0).DefaultCellStyle = StyleGroup
            grdDevice.Rows(0).Tag = New dbValues("Open=Y")

            m_TopDate = dSyncLocal.Date
        End If

        ' The new row goes at index 1, directly under the header row at index 0.
        grdDevice.Rows.Insert(1, Resources.GetPicture("message16"), "a", "b", "c")
        grdDevice.Rows(1).Height = RowHeightLine
        grdDevice.Rows(1).Tag = xTopPacket

        ' The fade runs on a pool thread so the UI thread is not blocked by its sleeps.
        System.Threading.ThreadPool.QueueUserWorkItem(AddressOf RowFadeIn, grdDevice.Rows(1))
    End Sub

    ''' <summary>
    ''' Worker loop that calls RowFadeIn2 eleven times, with j going 0, 10, ... 100 in steps 100 ms
    ''' apart, so the fade takes about a second.
    ''' </summary>
    Private Sub RowFadeIn(ByVal state As Object)
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ MessageHistory3.RowFadeIn") : Resume Next
L1:
        Dim i, j As Integer
        j = 0
        While True
            ' Stops if the control is disposed, because BeginInvoke needs a live control.
            If Me.IsDisposed Then Exit Sub
            BeginInvoke(New Delegate_RowFadeIn2(AddressOf RowFadeIn2), j, CType(state, DataGridViewRow))
            System.Threading.Thread.Sleep(100)
            j = j + 10
            If j > 100 Then Exit Sub
        End While
    End Sub

    ''' <summary>
    ''' Sets the row text to a grey level that runs from white when iFade is 0 to black when it is
    ''' 100.
    ''' </summary>
    Private Sub RowFadeIn2(ByVal iFade As Integer, ByVal Row As DataGridViewRow)
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ MessageHistory3.RowFadeIn2") : Resume Next
L1:
        '------------------------------------------------------------------------------------------------
        iFade = 255 - (iFade * 2.55)
        Row.DefaultCellStyle.ForeColor = Color.FromArgb(iFade, iFade, iFade)
    End Sub

    ''' <summary>
    ''' Handler attached by Initialize. A CHATUPDATE event reloads the current page on the UI
    ''' thread; other events are ignored here.
    ''' </summary>
    Private Sub Device_DeviceEvent(ByVal xValues As dbPacket)
        '-------------------------------------------------------------------------------------

        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ MessageHistory3.Device_DeviceEvent") : Resume Next
L1:
        '-------------------------------------------------------------------------------------
        Select Case UCase(xValues.Value("Event"))
            Case "CHATUPDATE"
                If Me.InvokeRequired Then Me.BeginInvoke(New Delegate_DeviceEvent(AddressOf Device_DeviceEvent), xValues) : Return
                NavPage_TextChanged(Nothing, Nothing)
        End Select
    End Sub

    ''' <summary>
    ''' Changing the page text fires NavPage_TextChanged, which does the actual reload.
    ''' </summary>
    Private Sub Nav_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles NavLeft.Click, NavRight.Click
        '-------------------------------------------------------------------------------------

        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ MessageHistory3.Nav_Click") : Resume Next
L1:
        '-------------------------------------------------------------------------------------

        If sender.name = "NavLeft" Then NavPage.Text = Val(NavPage.Text) - 1 Else NavPage.Text = Val(NavPage.Text) + 1
    End Sub

    ''' <summary>
    ''' Starts a load of the page shown in NavPage. It does nothing until a device is set.
    ''' </summary>
    Private Sub NavPage_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NavPage.TextChanged
        '-----------------------------------------------------------------------------------------
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ MessageHistory3.NavPage_TextChanged") : Resume Next
L1:
        '-----------------------------------------------------------------------------------------

        If Not m_Device Is Nothing Then
            ' Setting the text to 1 raises this event again, and that second call does the load,
            ' so Return here avoids loading twice.
            If Val(NavPage.Text) < 1 Then NavPage.Text = 1 : Return
            m_Page = Val(NavPage.Text)
            ' Italic search text is the placeholder shown by tsSearch_Leave, not something the
            ' user typed, so it counts as no search.
            m_Search = IIf(tsSearch.Font.Italic, "", tsSearch.Text)
            m_IsThreads = tsThreads.Checked
            m_IsLast = tsShowLast.Checked

            ' Shows the loading text as a single row right away, through the same path used for
            ' empty or failed results.
            GetMessages_Result(New dbResult("FAILURE", "", UCClientUi.QT("Loading", False, "", "") & "..."))
            m_LoadId = m_LoadId + 1
            ' The state array carries the page, the search text and this load's id; only the id at
            ' index 2 is read back.
            ThreadPool.QueueUserWorkItem(AddressOf GetMessages_Async, New Object() {Val(NavPage.Text), tsSearch.Text, m_LoadId})
        End If
    End Sub

    ''' <summary>
    ''' Runs on a pool thread. It calls the device with the state copied into fields by
    ''' NavPage_TextChanged and posts the result, with its load id, back to the UI thread.
    ''' </summary>
    Private Sub GetMessages_Async(ByVal state As Object)
        '-----------------------------------------------------------------------------------

        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ MessageHistory3.GetMessages_Async") : Resume Next
L1:
        '-----------------------------------------------------------------------------------
        Dim xFilter As New dbFilter, xresult As New dbResult

        If Len(m_Search) > 0 Then
            xFilter.Value("Body") = m_Search
            xFilter.SubPacket("Body").Attribute("Operator") = "LIKE"
        Else
            xFilter.Value("All") = "1"
        End If

        If m_IsThreads Then
            ' In thread mode the count is -50 when "show last" is checked and 50 otherwise, and
            ' the page and search are passed through.
            xresult = m_Device.GetThreads3(m_Search, IIf(m_IsLast, -50, 50), m_Page)
        Else
            ' In message mode the device is asked for up to 50 messages; the page and search text
            ' are not passed.
            xresult = m_Device.GetMessages3("", Date.MinValue, 50)
        End If

        ' Nothing is posted once the control is disposed, because BeginInvoke would need a live
        ' control.
        If Not Me.IsDisposed Then Me.BeginInvoke(New Delegate_GetMessages_Latest(AddressOf GetMessages_Latest), CInt(CType(state, Object())(2)), xresult)
    End Sub

    Private Sub GetMessages_Latest(ByVal iLoad As Integer, ByVal res As dbResult)
        ' Only the result of the most recently started load is drawn.
        If iLoad = m_LoadId Then GetMessages_Result(res)
    End Sub

    ''' <summary>
    ''' Draws a result: a non-empty successful list goes to Redraw, and anything else becomes one
    ''' full-width text row.
    ''' </summary>
    Private Sub GetMessages_Result(ByVal res As dbResult)

        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ MessageHistory3.GetMessages_Async") : Resume Next
L1:

        If res.Success AndAlso res.Entities.Count > 0 Then
            Redraw(res.Entities.Packet)
            Return
        End If

        ' A successful but empty result gets a "No messages to display" description before the
        ' text row is drawn.
        If res.Success Then res.Packet.Value("Description") = UCClientUi.QT("No messages to display", False, "", "")
        grdDevice.Rows.Clear()
        tsDelete.Enabled = False
        Dim r As Integer = grdDevice.Rows.Add(Resources.resBlank, "", res.ErrorText)
        grdDevice.Rows(r).Height = 40
        ' The text row has no Tag, so the click, delete and selection handlers ignore it, and its
        ' white selection colour keeps it from looking selected.
        grdDevice.Rows(r).DefaultCellStyle.SelectionBackColor = Color.White
        grdDevice.Rows(r).Tag = Nothing
    End Sub

    ''' <summary>
    ''' Detaches the device handler and drops the reference so device events no longer reach a
    ''' disposed control.
    ''' </summary>
    Private Sub MessageHistory_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        '---------------------------------------------------------------
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & "  @  MessageHistory_Disposed") : Resume Next
L1:
        '---------------------------------------------------------------
        If Not m_Device Is Nothing Then
            RemoveHandler m_Device.DeviceEvent, AddressOf Device_DeviceEvent
            m_Device = Nothing
        End If
    End Sub


    '--------------------------------------------------------------------------------------------------------------------------
    Private Sub Grid_CellMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles grdDevice.CellMouseClick
        '--------------------------------------------------------------------------------------------------------------------------
        Dim xPacket As dbPacket, bRows As Boolean, rc As Rectangle
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ MessageHistory3.Grid_CellMouseClick") : Resume Next
L1:
        '--------------------------------------------------------------------------------------------------------------------------
        If e.RowIndex < 0 Then Return

        xPacket = grdDevice.Rows(e.RowIndex).Tag
        If xPacket Is Nothing Then Return
        If e.Button = MouseButtons.Left Then
            ' Only the image cell of a header toggles. Message rows have neither Y nor N, so they
            ' take the Return branch.
            If e.ColumnIndex = 0 Then
                If xPacket.Value("Open") = "Y" Then
                    ' The highlighted icons are used because the mouse is still over the cell.
                    grdDevice.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = My.Resources.TreeClosedHi
                    xPacket.Value("Open") = "N"
                    bRows = False
                ElseIf xPacket.Value("Open") = "N" Then
                    grdDevice.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = My.Resources.TreeOpenHi
                    xPacket.Value("Open") = "Y"
                    bRows = True
                Else
                    Return
                End If
                ' Shows or hides the rows that follow the header; the toggle starts from the row
                ' just below it.
                GridRowsOpenClose(grdDevice, e.RowIndex + 1, bRows)
            End If
        ElseIf e.Button = MouseButtons.Right Then
            ' A right-click selects the row under the pointer.
            grdDevice.Rows(e.RowIndex).Selected = True
            rc = grdDevice.GetCellDisplayRectangle(e.ColumnIndex, e.RowIndex, True)
        End If
    End Sub

    ''' <summary>
    ''' Swaps a header's tree icon for its highlighted form while the pointer is over the image
    ''' cell; CellMouseLeave swaps it back.
    ''' </summary>
    Private Sub Grid_CellMouseEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdDevice.CellMouseEnter
        '--------------------------------------------------------------------------------------------------------------------------
        Dim xPacket As dbPacket
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & "  @  Grid_CellMouseEnter") : Resume Next
L1:
        '--------------------------------------------------------------------------------------------------------------------------
        If e.RowIndex < 0 Then Return

        xPacket = grdDevice.Rows(e.RowIndex).Tag

        If e.ColumnIndex = 0 Then
            If xPacket Is Nothing Then Return
            If xPacket.Value("Open") = "Y" Then
                grdDevice.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = My.Resources.TreeOpenHi
            ElseIf xPacket.Value("Open") = "N" Then
                grdDevice.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = My.Resources.TreeClosedHi
            End If
        End If
    End Sub

    Private Sub Grid_CellMouseLeave(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdDevice.CellMouseLeave
        '--------------------------------------------------------------------------------------------------------------------------
        Dim xPacket As dbPacket
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & "  @  Grid_CellMouseLeave") : Resume Next
L1:
        '--------------------------------------------------------------------------------------------------------------------------
        If e.RowIndex < 0 Then Return

        xPacket = grdDevice.Rows(e.RowIndex).Tag
        If xPacket Is Nothing Then Return

        If e.ColumnIndex = 0 Then
            If xPacket.Value("Open") = "Y" Then
                grdDevice.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = My.Resources.TreeOpen
            ElseIf xPacket.Value("Open") = "N" Then
                grdDevice.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = My.Resources.TreeClosed
            End If
        End If
    End Sub


    '--------------------------------------------------------------------------------------------------------------------------
    Public Sub Translate()
        '--------------------------------------------------------------------------------------------------------------------------
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & "  @  MessageHistory3.Translate") : Resume Next
L1:
        '--------------------------------------------------------------------------------------------------------------------------
        UCClientUi.Translate(Me)
        UCClientUi.Translate(Toolbar)
        UCClientUi.Translate(Navigation)
        colMsg3.HeaderText = UCClientUi.Translate("User", False, "", "")
        ' Translating the search text also covers the placeholder when it is shown.
        tsSearch.Text = UCClientUi.Translate(tsSearch.Text, False, "", "")
    End Sub

    '--------------------------------------------------------------------------------------------------------------------------
    Public Sub LoadCustom()

        '--------------------------------------------------------------------------------------------------------------------------
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ MessageHistory3.LoadCustom") : Resume Next
L1:
        '--------------------------------------------------------------------------------------------------------------------------
        Dim xColumn As DataGridViewColumn, sValues() As String, s As String
        For Each s In Columns.Split(";")
            ' Empty entries, such as the one after a trailing ";", are skipped.
            If Len(s) = 0 Then Continue For
            sValues = s.Split(",")

            xColumn = grdDevice.Columns(sValues(0))
            ' Unknown column names are skipped, so saved layouts with stale names do not break.
            If xColumn Is Nothing Then Continue For

            ' A width of -1 hides the column and -2 shows it. Any other value sets the width, with
            ' 10 pixels as the minimum.
            If Val(sValues(2)) = -1 Then
                xColumn.Visible = False
            ElseIf Val(sValues(2)) = -2 Then
                xColumn.Visible = True
            Else
                xColumn.Width = Math.Max(Val(sValues(2)), 10)
            End If

            ' A display index of 0 or less leaves the current position unchanged.
            If Val(sValues(1)) > 0 Then xColumn.DisplayIndex = Val(sValues(1))
        Next

    End Sub

    ''' <summary>
    ''' Opening a message row asks the host to open its chat; header rows, which have an Open value,
    ''' and Tag-less rows are ignored.
    ''' </summary>
    Private Sub grdDevice_CellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdDevice.CellContentClick
        '-------------------------------------------------------------------------------------------
        Dim xPacket, xPacket2 As dbPacket

        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ MessageHistory3.grdDevice_CellContentClick") : Resume Next
L1:
        '-------------------------------------------------------------------------------------------
        If e.RowIndex < 0 Then Return

        xPacket = grdDevice.Rows(e.RowIndex).Tag
        If xPacket Is Nothing OrElse Not xPacket.Valid Then Exit Sub
        If Len(xPacket.Value("Open")) > 0 Then Exit Sub

        xPacket2 = New dbPacket
        ' The action packet carries only the thread's chat id, under "Id".
        xPacket2.Value("Id") = xPacket.Value("ThreadChatId")
        RaiseEvent DoAction("Chat", xPacket2)
    End Sub

    Private Sub tsNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsNew.Click
        '----------------------------------------------------------------------------
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ MessageHistory3.tsNew_Click") : Resume Next
L1:
        '----------------------------------------------------------------------------
        RaiseEvent DoAction("NewChat", Nothing)
    End Sub

    ''' <summary>
    ''' Keeps threads/messages and show-first/show-last as exclusive pairs, then reloads.
    ''' </summary>
    Private Sub ViewToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsShowLast.Click, tsShowFirst.Click, tsThreads.Click, tsMessages.Click
        '----------------------------------------------------------------------------------------------------
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ MessageHistory3.ViewToolStripMenuItem_Click") : Resume Next
L1:
        '----------------------------------------------------------------------------------------------------

        Select Case UCase(sender.name)
            Case "TSTHREADS"
                tsMessages.Checked = Not tsThreads.Checked
            Case "TSMESSAGES"
                tsThreads.Checked = Not tsMessages.Checked
            Case "TSSHOWFIRST"
                tsShowLast.Checked = Not tsShowFirst.Checked
            Case "TSSHOWLAST"
                tsShowFirst.Checked = Not tsShowLast.Checked
        End Select

        ' The show menu is enabled only in thread mode, because only GetThreads3 uses the
        ' first/last choice.
        ShowToolStripMenuItem.Enabled = tsThreads.Checked
        NavPage_TextChanged(Nothing, Nothing)
    End Sub

    Private Sub MessageHistory_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        '------------------------------------------------------------------------------------------

        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ MessageHistory3.Load") : Resume Next
L1:
        '------------------------------------------------------------------------------------------
        tsNew.Image = libBranding.GetBrandingImage("NewMessage16")
        tsDelete.Image = libBranding.GetBrandingImage("Delete16")
        tsSearch.Image = libBranding.GetBrandingImage("Search16")
        tsView.Image = libBranding.GetBrandingImage("PresenceView16")
        tsSearchButton.Image = libBranding.GetBrandingImage("Search16")
    End Sub

    ''' <summary>
    ''' The grid fills the width and the height between its top and the navigation strip.
    ''' </summary>
    Private Sub MessageHistory_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        '-------------------------------------------------------------------------------------------

        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ MessageHistory3.Resize") : Resume Next
L1:
        '-------------------------------------------------------------------------------------------

        grdDevice.Size = New Size(Me.Width, Me.Height - grdDevice.Top - Navigation.Height)
        Toolbar.Width = Me.Width

        If m_SingleToolbar Then
            ' In single-toolbar mode the search box shares the navigation strip, so it gets a
            ' fixed width; otherwise it fills the toolbar apart from the New button and an
            ' 80-pixel margin.
            tsSearch.Width = 100
        Else
            tsSearch.Width = Me.Width - tsNew.Width - 80
        End If
        ' tsBlank is as wide as the search box and its button, so the layout stays the same when
        ' SearchVisible hides them and shows tsBlank instead.
        tsBlank.Width = tsSearch.Width + tsSearchButton.Width
    End Sub

    Private Sub tsSearchButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsSearchButton.Click
        '-------------------------------------------------------------------------------------------
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ MessageHistory3.tsSearchButton_Click") : Resume Next
L1:
        '-------------------------------------------------------------------------------------------
        NavPage_TextChanged(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Removes the italic placeholder on focus so the user types into an empty box.
    ''' </summary>
    Private Sub tsSearch_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsSearch.Enter
        '--------------------------------------------------------------------------------------------------------------------------
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & "  @  MessageHistory3.tsSearch_Enter") : Resume Next
L1:
        '--------------------------------------------------------------------------------------------------------------------------
        If tsSearch.Font.Italic Then
            tsSearch.Font = New Font(tsSearch.Font, FontStyle.Regular)
            tsSearch.ForeColor = Color.Black
            tsSearch.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' An empty box shows the italic placeholder again. The italic style is what marks the text as
    ''' not being a search.
    ''' </summary>
    Private Sub tsSearch_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsSearch.Leave
        '--------------------------------------------------------------------------------------------------------------------------
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & "  @  MessageHistory3.tsSearch_Leave") : Resume Next
L1:
        '--------------------------------------------------------------------------------------------------------------------------
        If Len(tsSearch.Text) = 0 Then
            tsSearch.Font = New Font(tsSearch.Font, FontStyle.Italic)
            tsSearch.ForeColor = Color.LightGray
            tsSearch.Text = UCClientUi.Translate("(Enter search text)", False, "", "")
        End If
    End Sub

    Private Sub tsSearch_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles tsSearch.KeyPress
        '--------------------------------------------------------------------------------------------------------------------------
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & "  @  MessageHistory3.tsSearchOrGrid_KeyPress") : Resume Next
L1:
        '--------------------------------------------------------------------------------------------------------------------------
        If CStr(e.KeyChar) = Chr(13) Then
            tsSearchButton_Click(Nothing, Nothing)
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Deletes the selected message row, as a thread in thread mode or as a single message
    ''' otherwise, and then reloads.
    ''' </summary>
    Private Sub tsDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsDelete.Click
        '-------------------------------------------------------------------------------------------
        Dim xPacket As dbPacket, xResult As dbResult
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ MessageHistory3.tsDelete_Click") : Resume Next
L1:
        '-------------------------------------------------------------------------------------------
        If grdDevice.SelectedRows.Count = 0 Then Return
        If grdDevice.SelectedRows(0).Index < 0 Then Return

        xPacket = grdDevice.SelectedRows(0).Tag
        If xPacket Is Nothing OrElse Not xPacket.Valid Then Exit Sub
        ' Header rows carry an Open value and cannot be deleted.
        If Len(xPacket.Value("Open")) > 0 Then Exit Sub

        If m_IsThreads Then
            ' In thread mode the id comes from the packet's "ThreadMessageId" value; in message
            ' mode it is the packet's own Id.
            xResult = m_Device.Delete("THREAD", CStr(xPacket.Value("ThreadMessageId")))
        Else
            xResult = m_Device.Delete("MESSAGE", xPacket.Id)
        End If
        If Not xResult.Success Then MsgBox(xResult.ErrorText, MsgBoxStyle.Exclamation)

        ' The reload runs whether or not the delete succeeded, and the Delete button stays
        ' disabled until a new selection.
        NavPage_TextChanged(Nothing, Nothing)
        tsDelete.Enabled = False
    End Sub

    ''' <summary>
    ''' Window handle of the grid, used by MoveUpDown to send key messages to it.
    ''' </summary>
    Public ReadOnly Property GridHandle() As IntPtr
        Get
            Return grdDevice.Handle
        End Get
    End Property

    Private Sub grdDevice_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles grdDevice.SelectionChanged
        '------------------------------------------------------------------------------
        Dim xPacket As dbPacket
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ MessageHistory3.grdDevice_SelectionChanged") : Resume Next
L1:
        '------------------------------------------------------------------------------
        tsDelete.Enabled = False
        If grdDevice.SelectedRows.Count = 0 Then Return
        xPacket = grdDevice.SelectedRows(0).Tag
        If xPacket Is Nothing Then Return
        tsDelete.Enabled = Len(xPacket.Value("Open")) = 0

        If tsDelete.Enabled Then RaiseEvent SelectionChange("Message", xPacket)
    End Sub

    ''' <summary>
    ''' Handler connected through WithEvents. READY, CHATNEW and CHATUPDATE events re-run Initialize
    ''' on the UI thread, which clears the grid and reloads it.
    ''' </summary>
    Private Sub m_Device_DeviceEvent(ByVal Packet As dbPacket) Handles m_Device.DeviceEvent
        '-------------------------------------------------------------------------------------

        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ MessageHistory3.m_Device_DeviceEvent") : Resume Next
L1:
        '-------------------------------------------------------------------------------------

        Select Case UCase(Packet.Value("Event"))
            Case "READY"
                ' The array supplies the device as Initialize's only argument.
                BeginInvoke(New Delegate_Initialize(AddressOf Initialize), New Object() {m_Device})
            Case "CHATNEW", "CHATUPDATE"
                BeginInvoke(New Delegate_Initialize(AddressOf Initialize), New Object() {m_Device})
        End Select
    End Sub

    ''' <summary>
    ''' The Left and Right keys collapse and expand the selected date header, like clicking its tree
    ''' icon.
    ''' </summary>
    Private Sub grdDevice_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles grdDevice.KeyUp
        '------------------------------------------------------------------------------
        Dim xPacket As dbPacket, bRows As Boolean, dgMsg As DataGridView

        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ MessageHistory3.grdDevice_KeyUp") : Resume Next
L1:
        '------------------------------------------------------------------------------
        dgMsg = sender

        Select Case e.KeyCode
            Case Keys.Left, Keys.Right
            Case Else
                Exit Sub
        End Select

        If sender.SelectedRows.Count = 0 Then Exit Sub

        xPacket = dgMsg.SelectedRows(0).Tag
        If xPacket Is Nothing Then Exit Sub
        ' Rows without an Open value are message rows and have nothing to collapse.
        If Len(xPacket.Value("Open")) = 0 Then Exit Sub

        If e.KeyCode = Keys.Left Then
            ' Plain icons are used here because the mouse is not over the cell.
            dgMsg.SelectedRows(0).Cells(0).Value = My.Resources.TreeClosed
            xPacket.Value("Open") = "N"
            bRows = False
        Else
            dgMsg.SelectedRows(0).Cells(0).Value = My.Resources.TreeOpen
            xPacket.Value("Open") = "Y"
            bRows = True
        End If

        GridRowsOpenClose(dgMsg, dgMsg.SelectedRows(0).Index + 1, bRows)


    End Sub

    ''' <summary>
    ''' Showing the search box hides tsBlank and hiding it shows tsBlank, so the toolbar keeps its
    ''' width.
    ''' </summary>
    Property SearchVisible() As Boolean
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
    ''' When set, the Toolbar strip is hidden, the New, Delete and search items move to the
    ''' navigation strip, and the grid starts at the top of the control.
    ''' </summary>
    Property SingleToolbar() As Boolean
        Get
            Return m_SingleToolbar
        End Get
        Set(ByVal value As Boolean)
            Dim xToolbar As ToolStrip
            Toolbar.Visible = Not value

            m_SingleToolbar = value

            If value Then
                xToolbar = Navigation
                Navigation.Height = 31
                grdDevice.Top = 0
                grdDevice.Height = Me.Height - Navigation.Height
            Else
                xToolbar = Toolbar
                Toolbar.Height = 25
                grdDevice.Top = Toolbar.Bottom
                grdDevice.Height = Me.Height - Navigation.Height - Toolbar.Height
            End If

            ' Setting Owner moves each item from one strip to the other.
            tsNew.Owner = xToolbar
            tsDelete.Owner = xToolbar
            tsSearch.Owner = xToolbar
            tsSearchButton.Owner = xToolbar
            tsBlank.Owner = xToolbar
            ' Resizing again puts the search box at the width that suits the new strip.
            MessageHistory_Resize(Nothing, Nothing)

        End Set
    End Property

    ''' <summary>
    ''' Runs a search for sText from code. The regular font makes the text count as a real search.
    ''' </summary>
    Public Sub DoSearch(ByVal sText As String)
        '-------------------------------------------------------------------------------------
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ MessageHistory3.DoSearch") : Resume Next
L1:
        '-------------------------------------------------------------------------------------
        tsSearch.ForeColor = Color.Black
        tsSearch.Font = New Font(tsSearch.Font, FontStyle.Regular)
        tsSearch.Text = sText
        ' When sText is empty, tsSearch_Leave turns the box back into the italic placeholder, so
        ' the reload that follows shows everything.
        tsSearch_Leave(Nothing, Nothing)
        tsSearchButton_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Returns the word in the selected row's third cell that starts with sStart, matched without
    ''' regard to case.
    ''' </summary>
    Public Function GetSuggestionText(ByVal sStart As String) As String
        '-------------------------------------------------------------------------------------
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ MessageHistory3.GetSuggestionText") : Resume Next
L1:
        '-------------------------------------------------------------------------------------
        Dim s As String
        If grdDevice.SelectedRows.Count = 0 Then Return ""
        s = grdDevice.SelectedRows(0).Cells(2).Value
        ' Adding sStart to the end guarantees a match. Example: "hello" with "xy" matches at 6,
        ' one past the end, so Mid returns "".
        s = Mid(s, InStr(s & sStart, sStart, CompareMethod.Text))
        s = Strings.Left(s, InStr(s & " ", " ") - 1)
        Return s
    End Function

    ''' <summary>
    ''' Returns an empty string whether or not a row is selected.
    ''' </summary>
    Public Function GetSuggestionTel() As String
        '-------------------------------------------------------------------------------------
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ MessageHistory3.GetSuggestionTel") : Resume Next
L1:
        '-------------------------------------------------------------------------------------
        If grdDevice.SelectedRows.Count = 0 Then Return ""
        Return ""
    End Function

    ''' <summary>
    ''' Moves the grid selection as if the key with code kUpDown were pressed, by sending a key-down
    ''' and then a key-up message to the grid.
    ''' </summary>
    Public Sub MoveUpDown(ByVal kUpDown As Integer, ByVal e As System.Windows.Forms.KeyEventArgs)

        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ MessageHistory3.MoveUpDown") : Resume Next
L1:
        '------------------------------------------------------------------
        Dim lParam As Integer = 0
        Const WM_KEYDOWN As Integer = &H100
        Const WM_KEYUP As Integer = &H101
        ' Sets the top two bits of lParam, which Win32 key messages use for the previous-state and
        ' transition flags of a key release.
        Const KF_REPEAT As Integer = &HC0000000

        ' SendMessage is synchronous, so the grid has processed the key before the next line runs.
        Win32.SendMessage(Me.GridHandle.ToInt32(), WM_KEYDOWN, CLng(kUpDown), lParam)
        Win32.SendMessage(Me.GridHandle.ToInt32(), WM_KEYUP, CLng(kUpDown), lParam + KF_REPEAT)

    End Sub

    ''' <summary>
    ''' Saves the widths under the "Message" key each time a width changes; InitializeGrid reads
    ''' them back.
    ''' </summary>
    Private Sub grdDevice_ColumnWidthChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewColumnEventArgs) Handles grdDevice.ColumnWidthChanged
        '-----------------------------------------------------------------
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ MessageHistory3.grdDevice_ColumnWidthChanged") : Resume Next
L1:
        '-----------------------------------------------------------------
        UCClientUi.SetColumnWidths(grdDevice, "Message")
    End Sub

End Class
