''' <summary>
''' A user control that shows the contacts a number has recently spoken with, followed by that
''' number's department colleagues, and optionally a route panel listing the legs of one call.
''' Search and ShowRoute store a guard value, run their database query on a thread-pool thread, and
''' pass the result back to the UI thread through BeginInvoke to Search_Result or ShowRoute_Result.
''' m_Last and m_LastCallId stop the same query from repeating. Clear empties m_LastCallId, which
''' makes both result handlers clear their lists and draw nothing until ShowRoute stores a call id.
''' Contact items are copied from the master PresenceView2 passed to Search, whose ItemChanged
''' events keep the copies current.
''' </summary>
Public Class ctlRecent

    ''' <summary>
    ''' Value matched against the master's Department by Search_Result. It is set to a fixed marker
    ''' string when Search gets no local packet, and an empty value skips the department copy.
    ''' </summary>
    Private m_Dept As String = ""
    Private m_Last As String = ""
    ''' <summary>
    ''' Starts non-empty so search results draw before any ShowRoute or Clear. Once emptied by
    ''' Clear, Search_Result and ShowRoute_Result stop after clearing their lists until ShowRoute
    ''' stores a call id.
    ''' </summary>
    Private m_LastCallId As String = "x"
    ''' <summary>
    ''' When False, Search skips the database and posts a FAILURE/NODATA result straight to
    ''' Search_Result.
    ''' </summary>
    Public ShowHistory As Boolean = True

    ''' <summary>
    ''' These signatures let BeginInvoke marshal pool-thread results onto the UI thread.
    ''' </summary>
    Public Delegate Sub Delegate_Search_Result(ByVal res As UCClient.dbResult)
    Public Delegate Sub Delegate_ShowRoute_Result(ByVal res As UCClient.dbResult, ByVal dStart As DateTime)

    '**************************************************************************************************************************

    Public Sub Initialize(ByVal _Device As UCClient.Interfaces.IDevice)
        On Error GoTo Catch_
Try_:
        PresenceView1.ToolbarVisible = False
        PresenceView1.ShowDuration = 0

        PresenceView1.Initialize(_Device, "CUSTOM", Nothing, "OPERATOR")

        PresenceView1.ShowActions = True

        Clear()

        ' Until a route is shown, the list fills the whole control.
        PresenceView1.Height = Height
Finally_:
        Exit Sub
Catch_:
        DealError(Err.Description & "  @  ctlRecent.Initialize")
        Resume Finally_
    End Sub

    '**************************************************************************************************************************
    Public Sub Clear()
        On Error GoTo Catch_
Try_:
        PresenceView1.ListView.Items.Clear()
        Grid.Visible = False
        lRoute.Visible = False
        PresenceView1.Height = Height
        ' Resetting both guards means the next Search or ShowRoute runs again even with unchanged
        ' input.
        m_LastCallId = ""
        m_Last = ""
Finally_:
        Exit Sub
Catch_:
        DealError(Err.Description & "  @  ctlRecent.Clear")
        Resume Finally_
    End Sub

    '**************************************************************************************************************************
    Public Sub Translate()
        On Error GoTo Catch_
Try_:
        PresenceView1.Translate()
Finally_:
        Exit Sub
Catch_:
        DealError(Err.Description & "  @  ctlRecent.Translate")
        Resume Finally_
    End Sub

    '**************************************************************************************************************************
    Public ReadOnly Property PresenceView() As PresenceView2
        Get
            Return PresenceView1
        End Get
    End Property

    '**************************************************************************************************************************
    Private WithEvents m_MasterView As PresenceView2 = Nothing
    Public Sub Search(ByVal xContact As UCClient.dbPacket, ByVal xLocal As UCClient.dbPacket, ByVal MasterView As PresenceView2)
        On Error GoTo Catch_
Try_:
        If xContact Is Nothing OrElse Not xContact.Valid Then
            Clear()
            Return
        End If

        m_MasterView = MasterView
        Dim sIn As String
        sIn = xContact.Value("Tel")

        ' m_Last is updated before the query runs, so a failed query for the same number is not
        ' retried until Clear.
        If sIn = m_Last Then Exit Sub
        m_Last = sIn

        If xLocal IsNot Nothing Then
            m_Dept = xLocal.Value("Department")
        Else
            m_Dept = "@#@"
        End If


        If ShowHistory Then
            Dim DBGetDelegate As New Threading.WaitCallback(AddressOf Search_Async)
            ' The number travels as a one-element array, which Search_Async reads as state(0).
            Threading.ThreadPool.QueueUserWorkItem(DBGetDelegate, New Object() {sIn})
        Else
            ' Posted rather than called directly, so this path reaches Search_Result on the UI
            ' thread the same way as the query path.
            BeginInvoke(New Delegate_Search_Result(AddressOf Search_Result), New Object() {New UCClient.dbResult("FAILURE", "NODATA")})

        End If



Finally_:
        Exit Sub
Catch_:
        DealError(Err.Description & "  @  ctlRecent.Search")
        Resume Finally_
    End Sub

    Public Sub Search_Async(ByVal state As Object)
        On Error GoTo Catch_
Try_:
        Dim sExt As String = state(0)
        Dim res As UCClient.dbResult
        Dim xFilter As New UCClient.dbFilter("ClassType", "XC")
        ' This Or sub-condition matches the number as either caller or called party.
        Dim xCond As UCClient.dbPacket = xFilter.SubPacket("Condition.Or", True)

        xCond.Value("CallHistory.CallerTel") = sExt
        xCond.Value("CallHistory.CalledTel") = sExt
        ' Caps the result at ten rows, one per ContactTel, ordered by Start.
        Dim xOptions As New UCClient.dbOptions("MaxRows=10")
        xOptions.Value("Unique\ContactTel") = True
        res = gSession.dbGet("CONNECTIONHISTORY", xFilter, New UCClient.dbFields("Start,Direction,ContactTel"), New UCClient.dbSorts("Start", True), xOptions)

        ' The control must not be touched from the pool thread, so the result is handed to the UI
        ' thread.
        BeginInvoke(New Delegate_Search_Result(AddressOf Search_Result), New Object() {res})

Finally_:
        Exit Sub
Catch_:
        DealError(Err.Description & "  @  ctlRecent.Search_Async")
        Resume Finally_
    End Sub

    Public Sub Search_Result(ByVal res As UCClient.dbResult)
        On Error GoTo Catch_
Try_:
        Dim xConn As UCClient.dbPacket
        Dim sExt As String
        Dim xIn As New UCClient.dbPacket
        Dim sString As String = ""

        Dim Item As ListViewItem
        ' Builds a comma list of numbers and a lookup packet keyed "E"+tel for start time and
        ' "D"+tel for the direction picture. For example, rows 201/I and 305/O give ",201,305",
        ' with E201, D201="DirectionIn", E305 and D305="DirectionOut".
        For Each xConn In res.Entities
            sString &= ","c & xConn.Value("ContactTel")

            xIn.Value("E" & xConn.Value("ContactTel")) = xConn.Value("Start")

            Select Case xConn.Value("Direction")
                Case "I"
                    sExt = "DirectionIn"
                Case "O"
                    sExt = "DirectionOut"
                Case Else
                    sExt = ""
            End Select
            xIn.Value("D" & xConn.Value("ContactTel")) = sExt
        Next

        PresenceView1.ListView.Items.Clear()
        If Len(m_LastCallId) = 0 Then Exit Sub
        ' Mid drops the leading comma. Master items whose ShortName is in the list are copied, so
        ' a recent number only shows if it equals a master ShortName.
        PresenceView1.CopyItems(m_MasterView, "ShortName", Mid(sString, 2))
        Dim dStart As DateTime
        For Each Item In PresenceView1.ListView.Items
            xConn = Item.Tag
            ' Falls back to Now when the item's ShortName has no recorded start.
            dStart = xIn.Value("E" & xConn.Value("ShortName"), Now)
            ' Puts all recent contacts under one translated "(Recent)" group heading.
            xConn.Value("Department") = "(" & QT("Recent", False, "", "") & ")"
            xConn.Value("LastSpoke") = dStart.ToLocalTime
            xConn.Value("SecondLine") = NiceDateTime(dStart.ToLocalTime, False)
            xConn.Value("SecondPicture") = xIn.Value("D" & xConn.Value("ShortName"))
        Next

        If Len(m_Dept) > 0 Then
            ' Colleagues are added after the recent entries.
            PresenceView1.CopyItems(m_MasterView, "Department", m_Dept)
        End If
        PresenceView1.Redraw()
        ' Groups by the Department values set above and orders by LastSpoke.
        PresenceView1.GroupAndSort("Department", "LastSpoke")
Finally_:
        Exit Sub
Catch_:
        DealError(Err.Description & "  @  ctlRecent.Search_Result")
        Resume Finally_
    End Sub

    '-------------------------------------------------------------------------------------------------------------

    Private Sub m_MasterView_ItemChanged(ByVal sId As String, ByVal Item As System.Windows.Forms.ListViewItem) Handles m_MasterView.ItemChanged
        On Error GoTo Catch_
Try_:
        Dim xCon As UCClient.dbPacket
        Dim Item2 As ListViewItem
        For Each Item2 In PresenceView1.ListView.Items
            If Item2.Tag Is Nothing Then Continue For
            ' Items are matched on the packet Id of their Tag. Items without a Tag are skipped
            ' because .Id would fail on them.
            If sId = Item2.Tag.Id Then
                ' Cloning keeps the blanks set next from being written into the master's own
                ' packet.
                xCon = CType(Item.Tag, UCClient.dbPacket).Clone("")

                xCon.Value("Department") = ""
                xCon.Value("LastSpoke") = ""
                PresenceView1.UpdateItem(xCon)
            End If
        Next
Finally_:
        Exit Sub
Catch_:
        DealError(Err.Description & "  @  ctlRecent.m_MasterView_ItemChanged")
        Resume Finally_
    End Sub

    '-------------------------------------------------------------------------------------------------------------
    Public Sub MoveUpDown(ByVal kUpDown As Integer, ByVal e As System.Windows.Forms.KeyEventArgs)
        On Error GoTo Catch_
Try_:
        PresenceView1.MoveUpDown(kUpDown, e)
Finally_:
        Exit Sub
Catch_:
        DealError(Err.Description & " @ ctlRecent.MoveUpDown")
        Resume Finally_
    End Sub

    '-------------------------------------------------------------------------------------------------------------
    Public Function GetSuggestionPeer() As UCClient.dbPacket
        On Error GoTo Catch_
Try_:
        Return PresenceView1.GetSuggestionPeer
Finally_:
        Exit Function
Catch_:
        DealError(Err.Description & " @ PresenceView.GetSuggestionPeer")
        Resume Finally_
    End Function

    Public Function GetSuggestionText(ByVal sStart As String) As String
        On Error GoTo Catch_
Try_:
        Return PresenceView1.GetSuggestionText(sStart)
Finally_:
        Exit Function
Catch_:
        DealError(Err.Description & " @ PresenceView.GetSuggestion")
        Resume Finally_
    End Function

    Public Function GetSuggestionTel() As String
        On Error GoTo Catch_
Try_:
        Return PresenceView1.GetSuggestionTel

Finally_:
        Exit Function
Catch_:
        DealError(Err.Description & " @ PresenceView.GetSuggestionTel")
        Resume Finally_
    End Function

    '************************************************************************************

    Public Function Direction(ByVal sDir As String, ByVal bMissed As Boolean) As String
        On Error GoTo Catch_
Try_:
        ' Only the first letter counts, in any case. For example, "out" with bMissed False gives
        ' "Outbound", and missed "O" gives "No answer". An empty sDir falls to Case Else.
        Select Case UCase(Mid(sDir, 1, 1))
            Case "I"
                sDir = IIf(bMissed, "Missed", "Inbound")
            Case "N"
                sDir = IIf(bMissed, "Missed", "Internal")
            Case "O"
                sDir = IIf(bMissed, "No answer", "Outbound")
            Case Else
                sDir = IIf(bMissed, "Missed", "Unknown")
        End Select
        Return UCClientUi.Translate(sDir, False, "", "")
Finally_:
        Exit Function
Catch_:
        DealError(Err.Description & "  @  frmCall.Direction")
        Resume Finally_
    End Function

    '********************************************************************************************************************
    Public Sub ShowRoute(ByVal xConn As UCClient.dbPacket)
        On Error GoTo Catch_
Try_:

        If xConn Is Nothing Then
            xConn = New UCClient.dbPacket
        End If
        ' CallId is used when present, otherwise the packet's own Id.
        Dim sId As String = xConn.Value("CallId", xConn.Id)
        ' The same call is not queried twice in a row.
        If sId = m_LastCallId Then Exit Sub
        Dim dStart As DateTime = xConn.Value("Call\Start")

        ' An empty id hides the route panel, but the query below is still queued.
        If Len(sId) = 0 Then
            Grid.Visible = False
            lRoute.Visible = False
            PresenceView1.Height = Height
        End If

        ' Stored before the query so ShowRoute_Result can tell whether the panel was cleared
        ' meanwhile.
        m_LastCallId = sId

        Dim sReason As String = xConn.Value("Call\ReasonDevice")
        ' The reason device is inserted into the <1> placeholder of the translated text. DIRECT
        ' and unknown reasons give an empty label.
        Select Case UCase(xConn.Value("Call\Reason"))
            Case "DIRECT"
                sReason = ""
            Case "REDIRECT"
                sReason = QT("Redirected from <1>", False, sReason, "")
            Case "PICKUP"
                sReason = QT("Pickup from <1>", False, sReason, "")
            Case "TRANSFER"
                sReason = QT("Transfered from <1>", False, sReason, "")
            Case Else
                sReason = ""
        End Select

        lRoute.Text = "  " & sReason


        ' The call start is passed along so each leg can be shown as an offset from it.
        Threading.ThreadPool.QueueUserWorkItem(AddressOf ShowRoute_Async, New Object() {sId, dStart})

Finally_:
        Exit Sub
Catch_:
        DealError(Err.Description & "  @  ctlRecent.ShowRoute")
        Resume Finally_
    End Sub

    '-----------------------------------------------------------------------------------
    Public Sub ShowRoute_Async(ByVal state As Object)
        On Error GoTo Catch_
Try_:
        Dim sId As String = state(0)
        Dim dStart As DateTime = state(1)

        Dim xFilter As New UCClient.dbFilter
        Dim res As UCClient.dbResult

        ' Fetches every history row of this call id, ordered by Start.
        res = gSession.dbGet("CONNECTIONHISTORY", New UCClient.dbFilter("CallHistoryId", sId), New UCClient.dbFields("Start,Direction,DurationTotal,ContactTel,Contact\Name"), New UCClient.dbSorts("Start", True), Nothing)

        ' Marshals the rows and the call start back to the UI thread.
        BeginInvoke(New Delegate_ShowRoute_Result(AddressOf ShowRoute_Result), New Object() {res, dStart})

Finally_:
        Exit Sub
Catch_:
        DealError(Err.Description & "  @  ctlRecent.ShowRoute_Async")
        Resume Finally_
    End Sub


    '-----------------------------------------------------------------------------------
    Public Sub ShowRoute_Result(ByVal res As UCClient.dbResult, ByVal dStart As DateTime)
        On Error GoTo Catch_
Try_:
        Dim xPacket As UCClient.dbPacket
        Dim lOffSet As Integer
        Dim lLastRow As Integer = -1
        Dim iLastHeight As Integer
        Dim sExtensions As String = ""
        Dim lLastOffset As Integer = -1

        Grid.Rows.Clear()
        ' A Clear since ShowRoute leaves the grid empty and stops here.
        If Len(m_LastCallId) = 0 Then Exit Sub
        For Each xPacket In res.Entities
            ' Rows without a number produce no grid line.
            If Len(xPacket.Value("ContactTel")) = 0 Then Continue For
            ' Seconds from call start to this leg. A missing Start gives 0, and negative offsets
            ' are clamped to 0.
            lOffSet = DateDiff(DateInterval.Second, dStart, xPacket.Value("Start", dStart))
            If lOffSet < 0 Then lOffSet = 0

            ' Legs with the same offset as the previous one share its row. For example, 201 then
            ' 202 both at +5 turn cell 2 from "201 Name" into "201, 202", and the names are
            ' dropped.
            If lOffSet = lLastOffset Then
                sExtensions &= xPacket.Value("ContactTel") & ", "
                Grid.Rows(lLastRow).Cells(2).Value = Strings.Left(sExtensions, Len(sExtensions) - 2)

            Else
                lLastRow = Grid.Rows.Add(EntityPicture("Direction", xPacket.Value("Direction"), 0), "+" & gTranslate.TranslateDuration(lOffSet, 1, False), xPacket.Value("ContactTel") & " " & xPacket.Value("Contact\Name"), Direction(xPacket.Value("Direction"), False), gTranslate.TranslateDuration(xPacket.Value("DurationTotal", 0), 1, False))
                ' Every row is assumed to be as tall as row 0.
                iLastHeight += Grid.Rows(0).Height
                sExtensions = xPacket.Value("ContactTel") & ", "
                lLastOffset = lOffSet
            End If
        Next

        ' No usable rows means the panel is hidden and the list gets the full height back.
        If iLastHeight = 0 Then
            Grid.Visible = False
            lRoute.Visible = False
            PresenceView1.Height = Height

            Exit Sub
        End If

        iLastHeight += Grid.ColumnHeadersHeight + lRoute.Height + 4
        ' Adds header, label and a 4 px margin, then caps the panel at half the control. For
        ' example, at Height 400 with three 22 px rows, a 23 px header and a 13 px label, the
        ' panel is 106 px: label at 294, grid at 309 with height 91, and list height 293.
        iLastHeight = Math.Min(iLastHeight, Height / 2)

        lRoute.Top = Me.Height - iLastHeight
        Grid.Height = iLastHeight - lRoute.Height - 2
        Grid.Top = Me.Height - iLastHeight + lRoute.Height + 2

        PresenceView1.Height = lRoute.Top - 1

        Grid.Visible = True
        lRoute.Visible = True
Finally_:
        Exit Sub
Catch_:
        DealError(Err.Description & "  @  ctlRecent.ShowRoute_Result")
        Resume Finally_
    End Sub

End Class
