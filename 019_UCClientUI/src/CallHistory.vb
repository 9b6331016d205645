' A user control that shows telephone call or connection history as a grouped DataGridView, one
' bold date row followed by one row per call. An Initialize overload picks the data source: a
' server query by filter (with a live monitor for connections), a telephony device, or a fixed
' packet. Page loads run on the thread pool through GetCalls_Async and return to the UI thread in
' GetCalls_Result, which hands rows to Redraw; live additions arrive in Connections_Update and are
' inserted under the top date row. Each call row's Tag holds its packet, enriched with Dial*
' values that the click handlers, context menu and suggestion functions read back.
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Threading
Imports UCClient

Public Class CallHistory
    ' Globals
    Public Event SelectionChanged(ByVal xData As dbPacket)
    ''' <summary>
    ''' Column layout read by LoadCustom as "name,displayIndex,width" entries separated by
    ''' semicolons; a width of -1 hides the column and -2 shows it.
    ''' </summary>
    Public Columns As String = ""
    ''' <summary>
    ''' Declared WithEvents, so m_Device_DeviceEvent receives its events; Initialize(Device) also
    ''' attaches Device_DeviceEvent with AddHandler, so both handlers run for each device event.
    ''' </summary>
    Private WithEvents m_Device As UCClient.Interfaces.IDeviceTelephony = Nothing
    Private m_LocalTel As String
    Private m_Type As String
    Private m_Filter As New dbFilter()
    ''' <summary>
    ''' One of ModePacket, ModeFilter or ModeDevice; GetCalls_Async uses it to decide where a page
    ''' of calls comes from.
    ''' </summary>
    Private m_Mode As Integer
    Private m_Fields As New dbFields()
    ''' <summary>
    ''' Local date of the top entry last drawn; Connections_Update compares a new entry's date
    ''' against it to decide whether a new date group row is needed, and treats the initial 1/1/1999
    ''' value as "nothing drawn yet".
    ''' </summary>
    Private m_TopDate As Date = #1/1/1999#
    ''' <summary>
    ''' Monitor id handed to gSession.dbMonitor and ended in CallHistory_Disposed; that method sets
    ''' it to "" so a monitor is ended only once.
    ''' </summary>
    Private m_MonitorId As String = "*"
    ''' <summary>
    ''' Set True when a page load is queued in NavPage_TextChanged and cleared once GetCalls_Async
    ''' has posted its result.
    ''' </summary>
    Private m_Busy As Boolean
    Private WithEvents m_Grid As DataGridView = Nothing
    ''' <summary>
    ''' Bold, bottom-aligned style for date group rows; built in Redraw and reused by
    ''' Connections_Update for the group rows it inserts.
    ''' </summary>
    Private StyleGroup As DataGridViewCellStyle
    Private Const ModePacket = 0
    Private Const ModeFilter = 1
    Private Const ModeDevice = 2

    ''' <summary>
    ''' Both heights are raised (to 34 and 28) by InitializeGrid in touch mode before any rows are
    ''' added.
    ''' </summary>
    Private RowHeightGroup As Integer = 28
    Private RowHeightLine As Integer = 22
    Public Event PageChanged()

    Public Sub Initialize(ByVal sType As String, ByVal Filter As dbFilter)
        ' Errors are reported through Common.DealError and Resume Next continues with the
        ' following statement, so a failed step does not stop the rest of the setup.
        On Error GoTo PROC_ERR
        ' Set Local vars
        CallHistory_Disposed(Nothing, Nothing)
        m_Mode = ModeFilter

        DialDevice1.Visible = False
        m_Type = sType
        m_Device = Nothing

        grdDevice.Visible = False
        grdDevice.Rows.Clear()

        ' Only a type of "CONNECTION" selects the connection grid; every other value, including
        ' CALLHISTORY and CALLCONNECTION, uses the call grid and sets m_Type to CALL, which
        ' GetCalls_Async later uses to query CALLHISTORY.
        If UCase(sType) = "CONNECTION" Then
            InitializeGrid(grdConnection)
        Else
            m_Type = "CALL"
            InitializeGrid(grdCalls)
        End If
        ' Runs after InitializeGrid because LoadCustom applies the Columns layout to whichever
        ' grid m_Grid now refers to.
        LoadCustom()

        m_Filter = Filter

        ' Get initial values
        Select Case UCase(sType)
            ' Loads the history once with a plain dbGet and draws it directly; the Exit Sub skips
            ' NavPage_TextChanged, so no paged reload is queued for this type.
            Case "CALLHISTORY"
                m_Fields = New dbFields("Id,Start,Direction,CallerContact\Id,CallerContact\Name,CalledContact\Id,CalledContact\Name,DurationTotal,CallerTel,CalledTel,Missed,Recorded")
                Dim xRes As dbResult = gSession.dbGet("CALLHISTORY", m_Filter, m_Fields, New dbSorts("Start", True))
                Redraw(xRes.Packet.SubPacket("Entities"))
                Exit Sub

            Case "CALLCONNECTION"
                m_Fields = New dbFields("Start,Direction,ContactTel,CallHistoryId,CallerContact\Id,CallerContact\Name,CalledContact\Id,CalledContact\Name,CallHistory\DurationTotal,CallHistory\CallerTel,CallHistory\CalledTel,CallHistory\Missed,CallHistory\Recorded")
                m_MonitorId = "*"
                ' Starts a server monitor on connection history; Connections_Update is called back
                ' for each change and only handles ADD events while page 1 is shown.
                Dim xRes As dbResult = gSession.dbMonitor("CONNECTIONHISTORY", m_MonitorId, m_Filter, , m_Fields, Nothing, Nothing, AddressOf Me.Connections_Update)

            ' Any other type, including "CONNECTION", gets the same monitor as CALLCONNECTION but
            ' with DurationTotal taken from the connection itself.
            Case Else
                ' CONNECTIONHISTORY
                m_Fields = New dbFields("Start,Direction,DurationTotal,ContactTel,CallHistoryId,CallerContact\Id,CallerContact\Name,CalledContact\Id,CalledContact\Name,CallHistory\CallerTel,CallHistory\CalledTel,CallHistory\Missed,CallHistory\Recorded")
                m_MonitorId = "*"
                Dim xRes As dbResult = gSession.dbMonitor("CONNECTIONHISTORY", m_MonitorId, m_Filter, , m_Fields, Nothing, Nothing, AddressOf Me.Connections_Update)

        End Select
        ' Queues the first paged load through the same path used by page navigation.
        NavPage_TextChanged(Nothing, Nothing)
        Exit Sub

PROC_ERR:
        Common.DealError(Err.Description & "  @  CallHistory.Initialize")
        Resume Next
    End Sub

    Public Sub Initialize(ByVal Device As UCClient.Interfaces.IDevice)
        On Error GoTo PROC_ERR
        CallHistory_Disposed(Nothing, Nothing)
        m_Mode = ModeDevice
        m_Device = Device
        m_Type = "DEVICE"
        ' Resets the filter caption; NavFilter_Click replaces it with the dialog's filter text
        ' when a filter is applied.
        NavFilter.Text = QT("&Filter", True) & ": " & QT("(None)")

        Dim xPktCaps As dbPacket = m_Device.GetProperty("Capabilities")
        ' The filter button is shown only when the device's Capabilities packet reports
        ' HistoryFilter as true.
        NavFilter.Visible = IsTrue(xPktCaps.Value("HistoryFilter"))

        ' Initialize Grid
        InitializeGrid(grdDevice)
        DialDevice1.Initialize(Device)

        ' Set formatting
        LoadCustom()

        ' The handler is attached only when a device is present; CallHistory_Disposed removes it
        ' again on the next Initialize or on disposal.
        If m_Device Is Nothing Then Exit Sub
        AddHandler m_Device.DeviceEvent, AddressOf Device_DeviceEvent

        ' Get initial values
        NavPage_TextChanged(Nothing, Nothing)
        Exit Sub

PROC_ERR:
        Common.DealError(Err.Description & "  @  CallHistory.Initialize2")
        Resume Next
    End Sub
    Private Sub InitializeGrid(grd As DataGridView)
        On Error GoTo PROC_ERR
        ' All three grids are hidden and emptied so that only the grid passed in is visible and
        ' holds rows.
        grdDevice.Visible = False
        grdDevice.Rows.Clear()

        grdConnection.Visible = False
        grdConnection.Rows.Clear()

        grdCalls.Visible = False
        grdCalls.Rows.Clear()

        m_Grid = grd
        m_Grid.Visible = True

        ' Touch resize
        If Touch AndAlso Me.Font.Size <> 12 Then
            Me.Font = New Font(Me.Font.FontFamily, 12, Me.Font.Style)
            m_Grid.ColumnHeadersHeight = 30
            RowHeightGroup = 34
            RowHeightLine = 28
            Dim xGridCol As DataGridViewColumn
            For Each xGridCol In m_Grid.Columns
                xGridCol.Width = xGridCol.Width * 2
            Next
        End If

        ' Stored column widths are read under the key "Call" for all three grids, after the touch
        ' doubling, and m_Grid_ColumnWidthChanged writes them back under the same key.
        GetColumnWidths(Grid, "Call")
        Exit Sub

PROC_ERR:
        Common.DealError(Err.Description & "  @  CallHistory.InitializeGrid")
        Resume Next
    End Sub

    Public Sub Initialize(ByVal sType As String, ByVal Packet As dbPacket)
        On Error GoTo PROC_ERR
        CallHistory_Disposed(Nothing, Nothing)
        ' Shows a packet that the caller already holds; GetCalls_Async does nothing in ModePacket,
        ' so no server query is made for it.
        m_Type = sType
        m_Device = Nothing

        grdDevice.Visible = False
        grdDevice.Rows.Clear()

        If UCase(sType) = "CONNECTION" Then
            InitializeGrid(grdConnection)
        Else
            m_Type = "CALL"
            InitializeGrid(grdCalls)
        End If
        LoadCustom()

        DialDevice1.Visible = False

        m_Grid.Visible = True

        Redraw(Packet)
        ' m_Mode is not set by this overload, so it keeps its previous value; on a control that
        ' has not been initialized before it is zero, ModePacket, and the navigation bar is hidden
        ' with the grid filling the control.
        If m_Mode = ModePacket Then
            Navigation.Visible = False
            m_Grid.Dock = DockStyle.Fill
        End If
        Exit Sub

PROC_ERR:
        Common.DealError(Err.Description & "  @  CallHistory.Initialize3")
        Resume Next
    End Sub

    Public Sub Redraw()
        On Error GoTo PROC_ERR
        ' Reloads the page number currently shown in NavPage.
        NavPage_TextChanged(Nothing, Nothing)
        Exit Sub

PROC_ERR:
        Common.DealError(Err.Description & "  @  CallHistory.Redraw")
        Resume Next
    End Sub

    Private Sub Redraw(Packet As dbPacket)
        On Error GoTo PROC_ERR
        ' Starts at a date no entry is expected to have, so the first entry always opens a date
        ' group row.
        Dim xDateOnly As Date = #1/1/1999#
        Dim xConn As dbPacket
        Dim xDate As Date
        Dim xAction As String
        Dim xCall As String
        Dim xName As String
        Dim iRowNo As Integer
        Dim xMissed As Boolean
        Dim xRecorded As Boolean
        Dim bRecorded As Boolean
        Dim xDuration As String
        Dim xDirection As String
        Dim sPrimary As String
        Dim sCallTel As String
        Dim sDialTel As String
        Dim sDialName As String
        Dim iDuration As Integer
        Dim iCallDuration As Integer
        Dim bDisplayTrunk As Boolean

        ' Branding flag that makes device rows show and dial the trunk prefix; read once per
        ' redraw.
        bDisplayTrunk = IsTrue(GetBrandingInteger("ShowTrunk"))
        StyleGroup = New DataGridViewCellStyle(m_Grid.DefaultCellStyle)
        StyleGroup.Font = New Font(StyleGroup.Font, FontStyle.Bold)
        StyleGroup.SelectionBackColor = Color.White
        StyleGroup.SelectionForeColor = Color.Black
        StyleGroup.Alignment = DataGridViewContentAlignment.BottomLeft

        ' Redraw replaces the whole grid, so a page is always drawn from scratch.
        m_Grid.Rows.Clear()

        ' Remembered for Connections_Update, which inserts live entries under the top group row
        ' only when their local date matches this one.
        m_TopDate = CDate(Packet.Value("#1\Start", "00:00:00")).ToLocalTime.Date
        If Packet.Count = 0 Then Exit Sub

        ' Set True here and not changed again in this method, so xRecorded depends only on the
        ' entry's own recorded flags.
        bRecorded = True

        For Each xConn In Packet.SubPackets
            ' Get the local time for the Connection/Call
            xDate = CDate(xConn.Value("Start", "00:00:00")).ToLocalTime

            ' Check for change of date
            If xDateOnly <> xDate.Date Then
                ' Get date of the response
                xName = gTranslate.TranslateDateTime(xDate, True)

                ' Create Group Row
                iRowNo = m_Grid.Rows.Add(My.Resources.TreeOpen, Resources.resBlank, xName)

                m_Grid.Rows(iRowNo).Height = RowHeightGroup
                m_Grid.Rows(iRowNo).DefaultCellStyle = StyleGroup
                ' A non-empty Open value marks a group row; click, key, selection and suggestion
                ' code use it to tell group rows from call rows.
                m_Grid.Rows(iRowNo).Tag = New dbValues("Open=Y")

                xDateOnly = xDate.Date
            End If

            xMissed = IsTrue(xConn.Value("CallHistory\Missed"))
            xCall = ""
            xName = ""
            ' The entry's own Recorded value is used when present, with CallHistory\Recorded as
            ' the fallback.
            xRecorded = IsTrue(xConn.Value("Recorded", xConn.Value("CallHistory\Recorded"))) And bRecorded
            ' The recording column is shown as soon as one recorded entry appears and is not
            ' hidden again here.
            If xRecorded And Not m_Grid.Columns(1).Visible Then m_Grid.Columns(1).Visible = True

            ' Only the first letter of Direction counts. xCall names the far party (Caller or
            ' Called) whose number and name are displayed and dialled; xName names the local
            ' party.
            Select Case UCase(Mid(xConn.Value("Direction"), 1, 1))
                Case "I"
                    xDirection = IIf(xMissed, "Missed", "In")
                    xCall = "Caller"
                    xName = "Called"
                Case "O"
                    xDirection = IIf(xMissed, "No ans", "Out")
                    xCall = "Called"
                    xName = "Caller"
                Case Else
                    xDirection = IIf(xMissed, "No ans", "Int")
                    ' For internal calls the far party is found by comparing the caller's number
                    ' with the connection's own number (CONNECTION) or with m_LocalTel (DEVICE);
                    ' in CALL mode xCall and xName stay empty.
                    If m_Type = "CONNECTION" Then
                        If xConn.Value("CallerContact\Tel") = xConn.Value("ContactTel") Then
                            xCall = "Called"
                            xName = "Caller"
                        Else
                            xCall = "Caller"
                            xName = "Called"
                        End If
                    ElseIf m_Type = "DEVICE" Then
                        If xConn.Value("CallerContact\Tel") = m_LocalTel Then
                            xCall = "Called"
                            xName = "Caller"
                        Else
                            xCall = "Caller"
                            xName = "Called"
                        End If
                    End If
            End Select

            ' Row 0 always holds the first group row, so a data row never gets index 0 and the
            ' later check on iRowNo can tell whether a row was added.
            iRowNo = 0
            xAction = QT(xDirection)

            iDuration = Val(xConn.Value("DurationTotal"))
            iCallDuration = Val(xConn.Value("CallHistory\DurationTotal"))
            ' When the connection and the whole call differ by more than two seconds both are
            ' shown; a 30 second connection in a 45 second call gives the 30 second duration
            ' followed by the 45 second one in brackets. Otherwise only the connection's duration
            ' is shown.
            If iCallDuration > 0 AndAlso Math.Abs(iCallDuration - iDuration) > 2 Then
                xDuration = gTranslate.TranslateDuration(iDuration, 1) & " (" & gTranslate.TranslateDuration(iCallDuration, 1) & ")"
            Else
                xDuration = gTranslate.TranslateDuration(iDuration)
            End If


            If m_Type = "CONNECTION" Then
                iRowNo = m_Grid.Rows.Add(Resources.GetPicture("Direction" & xDirection), If(xRecorded, Resources.GetPicture("Recording16"), My.Resources.Blank1), _
                                         NiceDateTime(xDate.TimeOfDay), _
                                         xConn.Value("ContactTel"), _
                                         xConn.Value("CallHistory\" & xCall & "Tel") & "  " & xConn.Value(xCall & "Contact\Name"), _
                                         xAction, _
                                         xDuration)
            Else
                If m_Type = "DEVICE" Then
                    sCallTel = xConn.Value("CallHistory\" & xCall & "Tel")
                    sDialTel = sCallTel
                    ' The contact name from the entry is used first, with a translated "(Unknown)"
                    ' when it has none.
                    sDialName = xConn.Value(xCall & "Contact\Name", QT("(Unknown)"))

                    sPrimary = xConn.Value(xCall & "Contact\ClassType", "CE")
                    ' For contact class types other than CI and CU the contact cache is looked up
                    ' by number; a cached DisplayName replaces the name, and the cache packet,
                    ' possibly Nothing, is stored as the Data subpacket the context menu reads its
                    ' actions from.
                    If sPrimary <> "CI" And sPrimary <> "CU" Then
                        Dim xCCPacket As dbPacket = ContactCacheGet(sCallTel)
                        If Not xCCPacket Is Nothing Then
                            sDialName = xCCPacket.Value("DisplayName", sDialName)
                        End If
                        xConn.SubPacket("Data", True) = xCCPacket

                    End If

                    ' Trunk
                    If bDisplayTrunk AndAlso Len(xConn.Value("CallHistory\Trunk")) <> 0 Then
                        sDialTel = xConn.Value("CallHistory\Trunk") & sCallTel
                        sCallTel = sCallTel & " [" & xConn.Value("CallHistory\Trunk") & "]"
                    End If

                    iRowNo = m_Grid.Rows.Add(Resources.GetPicture("Direction" & xDirection), _
                                         IIf(xRecorded, Resources.GetPicture("Recording16"), Resources.resBlank), _
                                         NiceDateTime(xDate.TimeOfDay), _
                                         sCallTel, _
                                         sDialName, _
                                         xDuration, _
                                         xAction)

                    ' The Dial* values are stored on the packet kept in the row Tag, so the dial
                    ' click, context menu and suggestion functions read them without recomputing.
                    xConn.Value("DialTel") = sDialTel
                    xConn.Value("DialName") = sDialName
                    xConn.Value("DialClassType") = xConn.Value(xCall & "Contact\ClassType", "CK")
                    xConn.Value("DialForeignId") = xConn.Value(xCall & "Contact\ForeignId")
                    ' Marks the far party's contact subpacket with id Contact and the local
                    ' party's with id Local; the click handler and context menu look up
                    ' "!Contact".
                    xConn.SubPacket(xCall & "Contact", True).Attribute("id") = "Contact"
                    xConn.SubPacket(xName & "Contact", True).Attribute("id") = "Local"


                Else
                    ' In CALL mode both parties are shown, caller in one column and called party
                    ' in the next, while the Dial* values still follow xCall.
                    xConn.Value("DialTel") = xConn.Value("CallHistory\" & xCall & "Tel")
                    xConn.Value("DialName") = xConn.Value(xCall & "Contact\Name")
                    xConn.Value("DialClassType") = xConn.Value(xCall & "Contact\ClassType", "CK")
                    xConn.Value("DialForeignId") = xConn.Value(xCall & "Contact\ForeignId")

                    iRowNo = m_Grid.Rows.Add(Resources.GetPicture("Direction" & xDirection), IIf(xRecorded, Resources.GetPicture("Recording16"), Resources.resBlank), _
                                             NiceDateTime(xDate.TimeOfDay), _
                                             xConn.Value("CallerTel") & "  " & xConn.Value("CallerContact\Name"), _
                                             xConn.Value("CalledTel") & "  " & xConn.Value("CalledContact\Name"), _
                                             xAction, _
                                             gTranslate.TranslateDuration(Val(xConn.Value("DurationTotal", 0))))
                End If
            End If

            ' Store relevant reference values
            If iRowNo <> 0 Then
                ' CallId and ContactId are copied to fixed keys so that users of the row packet
                ' need not know whether it came from a call or a connection.
                xConn.Value("CallId") = xConn.Value("CallHistoryId")
                xConn.Value("ContactId") = xConn.Value(xCall & "Contact\Id")

                m_Grid.Rows(iRowNo).Height = RowHeightLine
                m_Grid.Rows(iRowNo).Tag = xConn
            End If

        Next
        ' Raised after all rows are drawn, also when the page came from a live load.
        RaiseEvent PageChanged()
        Exit Sub

PROC_ERR:
        Common.DealError(Err.Description & "  @  CallHistory.Redraw")
        Resume Next
    End Sub

    Private Delegate Sub Delegate_Event(ByVal sCategory As String, ByVal sEvent As String, ByVal xPacket As dbPacket)
    Private Sub Connections_Update(ByVal sCategory As String, sEvent As String, xPacket As dbPacket)
        On Error GoTo PROC_ERR
        ' Live additions are only shown on page 1, where the newest entries are at the top.
        If Not Val(NavPage.Text) = 1 Then Exit Sub
        ' Only display subsequent events for single page display
        If Not sEvent = "ADD" Then Exit Sub

        ' Monitor and device callbacks can arrive on other threads, so the call is repeated on the
        ' UI thread before the grid is touched.
        If InvokeRequired Then
            BeginInvoke(New Delegate_Event(AddressOf Connections_Update), sCategory, sEvent, xPacket)
            Exit Sub
        End If

        Dim bMissed As Boolean
        Dim bRecorded As Boolean
        Dim iRowNo As Integer
        Dim xAction As String
        Dim xCall As String
        Dim xDirection As String
        Dim xNameTel As String
        Dim xName2 As String
        Dim xNameTel2 As String
        Dim xCCPacket As dbPacket
        Dim xDate As Date
        Dim xConn As dbPacket

        xConn = xPacket.SubPacket("Values")

        xNameTel = ""
        xNameTel2 = ""
        xName2 = ""

        ' Packets with no valid Values subpacket are ignored.
        If Not xConn.Valid Then Exit Sub

        Dim rStyleGrn As DataGridViewCellStyle = New DataGridViewCellStyle(m_Grid.DefaultCellStyle)
        rStyleGrn.ForeColor = Color.White

        ' Get date of the response
        xDate = CDate(xConn.Value("Start", "00:00:00")).ToLocalTime
        ' A new entry with a date different from the top group needs its own group row at index 0;
        ' if nothing has been drawn yet the grid only holds a message row, which is cleared first.
        If Not m_TopDate = xDate.Date Then
            If m_TopDate = #1/1/1999# Then m_Grid.Rows.Clear()
            m_Grid.Rows.Insert(0, My.Resources.TreeOpen, Resources.resBlank, NiceDateTime(xDate, True))
            m_Grid.Rows(0).Height = RowHeightGroup
            m_Grid.Rows(0).DefaultCellStyle = StyleGroup
            m_Grid.Rows(0).Tag = New dbValues("Open=Y")

            m_TopDate = xDate.Date
        End If

        ' Unlike Redraw, only CallHistory\Missed and CallHistory\Recorded are read here.
        bMissed = IsTrue(xConn.Value("CallHistory\Missed"))
        bRecorded = IsTrue(xConn.Value("CallHistory\Recorded"))
        If bRecorded And Not m_Grid.Columns(1).Visible Then m_Grid.Columns(1).Visible = True

        xCall = ""
        ' Same far-party rule as in Redraw, but only xCall is needed because no Contact or Local
        ' ids are set on live entries.
        Select Case UCase(Mid(xConn.Value("Direction"), 1, 1))
            Case "I"
                xDirection = IIf(bMissed, "Missed", "In")
                xCall = "Caller"
            Case "O"
                xDirection = IIf(bMissed, "No ans", "Out")
                xCall = "Called"
            Case Else
                xDirection = IIf(bMissed, "No ans", "Int")
                If m_Type = "CONNECTION" Then
                    If xConn.Value("CallerContact\Tel") = xConn.Value("ContactTel") Then
                        xCall = "Called"
                    Else
                        xCall = "Caller"
                    End If
                ElseIf m_Type = "DEVICE" Then
                    If xConn.Value("CallerContact\Tel") = m_LocalTel Then
                        xCall = "Called"
                    Else
                        xCall = "Caller"
                    End If
                End If
        End Select

        iRowNo = 0
        xAction = QT(xDirection)

        If m_Type = "CONNECTION" Then
            ' Every live entry goes to index 1, directly under the top group row, so the newest
            ' entry is always first in its day.
            m_Grid.Rows.Insert(1, Resources.GetPicture("Direction" & xDirection), If(bRecorded, Resources.GetPicture("Recording16"), My.Resources.Blank1), _
                                         NiceDateTime(xDate.TimeOfDay), _
                                         xConn.Value("ContactTel"), _
                                         xConn.Value("CallHistory\" & xCall & "Tel") & "  " & xConn.Value(xCall & "Contact\Name"), _
                                         xAction, _
                           gTranslate.TranslateDuration(Val(xConn.Value("DurationTotal"))))

        ElseIf m_Type = "DEVICE" Then
            xNameTel = xConn.Value("CallHistory\" & xCall & "Tel")
            xNameTel2 = xNameTel
            xName2 = xConn.Value(xCall & "Contact\Name")

            ' The cache is consulted for every live device entry, whatever the contact's class
            ' type, unlike Redraw.
            xCCPacket = ContactCacheGet(xNameTel)
            If IsTrue(GetBrandingInteger("ShowTrunk")) AndAlso Len(xConn.Value("CallHistory\Trunk")) <> 0 Then
                xNameTel2 = xConn.Value("CallHistory\Trunk") & xNameTel
                xNameTel = xNameTel & " [" & xConn.Value("CallHistory\Trunk") & "]"
            End If
            If Not xCCPacket Is Nothing Then xName2 = xCCPacket.Value("DisplayName", xName2)

            ' Stores the cache result, possibly Nothing, as the Data subpacket the context menu
            ' reads actions from.
            xConn.SubPacket("Data", True) = xCCPacket
            m_Grid.Rows.Insert(1, Resources.GetPicture("Direction" & xDirection), _
                                         If(bRecorded, Resources.GetPicture("Recording16"), My.Resources.Blank1), _
                                         NiceDateTime(xDate.TimeOfDay), _
                                         xNameTel, _
                                         xName2, _
                                         gTranslate.TranslateDuration(Val(xConn.Value("DurationTotal"))), _
                                         xAction)

            xConn.Value("DialTel") = xNameTel2
            xConn.Value("DialName") = xName2
            xConn.Value("DialClassType") = xConn.Value(xCall & "Contact\ClassType", "CK")
            xConn.Value("DialForeignId") = xConn.Value(xCall & "Contact\ForeignId")

        Else
            xNameTel = xConn.Value("CallHistory\" & xCall & "Tel")
            xName2 = xConn.Value(xCall & "Contact\Name")
            xConn.Value("DialTel") = xNameTel
            xConn.Value("DialName") = xName2
            xConn.Value("DialClassType") = xConn.Value(xCall & "Contact\ClassType", "CK")
            xConn.Value("DialForeignId") = xConn.Value(xCall & "Contact\ForeignId")

            m_Grid.Rows.Insert(1, Resources.GetPicture("Direction" & xDirection), If(bRecorded, Resources.GetPicture("Recording16"), My.Resources.Blank1), _
                                        NiceDateTime(xDate.TimeOfDay), _
                                        xConn.Value("CallHistory\CallerTel") & "  " & xConn.Value("CallerContact\Name"), _
                                        xConn.Value("CallHistory\CalledTel") & "  " & xConn.Value("CalledContact\Name"), xAction, _
                                        gTranslate.TranslateDuration(Val(xConn.Value("DurationTotal"))))

        End If

        ' Store relevant reference values
        xConn.Value("CallId") = xConn.Value("CallHistoryId")
        xConn.Value("ContactId") = xConn.Value(xCall & "Contact\Id")

        m_Grid.Rows(1).Height = RowHeightLine
        ' The row Tag carries the packet so clicks and selection work on live rows as on drawn
        ' ones.
        m_Grid.Rows(1).Tag = xConn

        ' Fades the new row's text in on a thread-pool thread so the UI thread is not held for the
        ' animation.
        ThreadPool.QueueUserWorkItem(AddressOf RowFadeIn, m_Grid.Rows(1))

        ' Other rows with the same displayed number get the same name, so rows drawn before the
        ' contact was cached agree with the new one.
        If m_Type = "DEVICE" Then UpdateNames(xNameTel, xName2, False)

        ' Have to keep code checking as call is not completed yet!!!
        If m_Filter.Count > 1 Then
            Thread.Sleep(500)
            NavPage_TextChanged(Nothing, Nothing)
        Else
            RaiseEvent PageChanged()
        End If
        Exit Sub

PROC_ERR:
        Common.DealError(Err.Description & "  @  CallHistory.ConnectionsUpdate")
        Resume Next
    End Sub

    Private Sub UpdateNames(ByVal sTel As String, sName As String, bStartsWith As Boolean)
        On Error GoTo PROC_ERR
        ' An empty number would match every row in the contains test, so it is rejected first.
        If Len(sTel) = 0 Then Exit Sub
        Dim xRow As DataGridViewRow
        For Each xRow In m_Grid.Rows
            If bStartsWith Then
                ' Column 3 holds the displayed number and column 4 the name. With bStartsWith the
                ' number only needs to occur anywhere in the cell text, case-insensitively;
                ' otherwise the cell must equal it, with & "" turning an empty cell into "".
                If InStr(xRow.Cells(3).Value, sTel, CompareMethod.Text) > 0 Then
                    xRow.Cells(4).Value = sName
                End If
            Else
                If xRow.Cells(3).Value & "" = sTel Then
                    ' Update name
                    xRow.Cells(4).Value = sName
                End If
            End If
        Next
        Exit Sub

PROC_ERR:
        Common.DealError(Err.Description & "  @  CallHistory.UpdateNames")
        Resume Next
    End Sub

    Private Sub RowFadeIn(ByVal state As Object)
        On Error GoTo PROC_ERR
        Dim iFade As Integer
        ' Eleven steps 100 ms apart, 0 to 100 in tens, each marshalled to the UI thread; the loop
        ' stops if the control is disposed.
        For iFade = 0 To 100 Step 10
            If Me.IsDisposed Then Exit Sub
            BeginInvoke(New Delegate_RowFadeIn2(AddressOf RowFadeIn2), iFade, CType(state, DataGridViewRow))
            Thread.Sleep(100)
        Next
        Exit Sub

PROC_ERR:
        Common.DealError(Err.Description & " @ CallHistory.RowFadeIn")
        Resume Next
    End Sub
    Private Delegate Sub Delegate_RowFadeIn2(ByVal iFade As Integer, ByVal Row As DataGridViewRow)
    Private Sub RowFadeIn2(ByVal iFade As Integer, ByVal Row As DataGridViewRow)
        On Error GoTo PROC_ERR
        ' Maps progress to a grey level from white to black: 0 gives 255, 50 gives 128 after
        ' rounding, 100 gives 0.
        iFade = 255 - iFade * 2.55
        Row.DefaultCellStyle.ForeColor = Color.FromArgb(iFade, iFade, iFade)
        Exit Sub

PROC_ERR:
        Common.DealError(Err.Description & " @ CallHistory.RowFadeIn2")
        Resume Next
    End Sub
    Private Sub Device_DeviceEvent(ByVal xValues As dbPacket)
        On Error GoTo PROC_ERR
        ' Only device histories react; Initialize(Device) sets m_Type to DEVICE.
        If m_Type <> "DEVICE" Then Exit Sub

        Select Case UCase(xValues.Value("Event"))
            ' A completed connection is wrapped under "Values", the shape monitor callbacks use,
            ' and passed to Connections_Update as an ADD, which handles the thread switch itself.
            Case "CONNECTIONCOMPLETE"
                Dim xNew As New dbPacket()
                xNew.SubPacket("Values") = xValues
                Connections_Update("Custom", "ADD", xNew)

            Case "CONTACTUPDATE", "CONTACTREMOVE"
                ' Contact changes are marshalled to the UI thread here because UpdateNames writes
                ' grid cells directly.
                If InvokeRequired Then
                    BeginInvoke(New Delegate_DeviceEvent(AddressOf Device_DeviceEvent), xValues)
                    Exit Sub
                End If

                Dim xPhone As dbPacket
                Dim bIncomplete As Boolean
                For Each xPhone In xValues.SubPacket("Telephone").SubPackets
                    ' The appended "x" keeps an empty number from failing. A number starting with
                    ' "+" is matched by containment, so "+44 20" reduced to digits "4420" updates
                    ' any row whose number text contains 4420.
                    bIncomplete = Strings.Left(xPhone.InnerText & "x", 1) = "+"
                    UpdateNames(DigitsOnly(xPhone.InnerText), GetDisplayName(xValues), bIncomplete)
                Next
        End Select
        Exit Sub

PROC_ERR:
        Common.DealError(Err.Description & " @ CallHistory.Device_DeviceEvent")
        Resume Next
    End Sub

    Private Sub Nav_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles NavLeft.Click, NavRight.Click
        On Error GoTo PROC_ERR
        ' Changing NavPage.Text fires NavPage_TextChanged, which performs the actual load.
        If sender.name = "NavLeft" Then
            NavPage.Text = Val(NavPage.Text) - 1
        Else
            NavPage.Text = Val(NavPage.Text) + 1
        End If
        Exit Sub

PROC_ERR:
        Common.DealError(Err.Description & " @ CallHistory.Nav_Click")
        Resume Next
    End Sub

    Private Sub NavPage_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NavPage.TextChanged
        On Error GoTo PROC_ERR
        If m_Grid Is Nothing Then Exit Sub

        ' A page below 1 is reset to 1; setting the text fires this handler again, which then
        ' loads page 1.
        If Val(NavPage.Text) < 1 Then
            NavPage.Text = 1
        Else

            ' Make call for next page
            m_Busy = True
            ' A failure result with the Loading text goes through GetCalls_Result's failure path,
            ' which clears the grid and shows that text in one message row while the page loads.
            GetCalls_Result(New dbResult("FAILURE", "", QT("Loading") & "..."))
            ' The page number is passed as state because the load runs on a thread-pool thread.
            ThreadPool.QueueUserWorkItem(AddressOf GetCalls_Async, Val(NavPage.Text))
        End If
        Exit Sub

PROC_ERR:
        Common.DealError(Err.Description & " @ CallHistory.NavPage_TextChanged")
        Resume Next
    End Sub
    Private Sub GetCalls_Async(ByVal state As Object)
        On Error GoTo PROC_ERR
        Dim iPage As Integer = state
        Dim Res As New dbResult

        ' Look for single device calls
        Select Case m_Mode
            Case ModePacket
                Exit Sub

            Case ModeDevice
                ' Device and filter modes both fetch 50 rows per page for the requested page
                ' number.
                Res = m_Device.GetCalls(m_Filter, 50, iPage)

            Case ModeFilter
                ' m_Type is CALL for every Initialize type except CONNECTION, so only the
                ' connection grid queries CONNECTIONHISTORY.
                If (m_Type) = "CALL" Then
                    Res = gSession.dbGet("CALLHISTORY", m_Filter, m_Fields, New dbSorts("Start", True), New dbOptions("MaxRows=50,PageNo=" & iPage))
                Else
                    Res = gSession.dbGet("CONNECTIONHISTORY", m_Filter, m_Fields, New dbSorts("Start", True), New dbOptions("MaxRows=50,PageNo=" & iPage))
                End If
        End Select

        ' The result is posted to the UI thread unless the control was disposed while the query
        ' ran.
        If Not (Me.IsDisposed) Then BeginInvoke(New Delegate_GetCalls_Result(AddressOf GetCalls_Result), Res)
        m_Busy = False
        Exit Sub

PROC_ERR:
        Common.DealError(Err.Description & " @ CallHistory.GetCalls_Async")
        Resume Next
    End Sub

    Private Sub GetCalls_Result(ByVal res As dbResult)
        On Error GoTo PROC_ERR
        If res.Success Then
            ' A server flag can hide the duration column; it is not shown again in this method.
            If IsTrue(res.Value("HideDuration")) Then colCall6.Visible = False

            ' Entities go to Redraw; an empty page is turned into a "No calls to display" message
            ' row through the same path as a failure.
            If res.Packet.SubPacket("Entities").Count > 0 Then
                Redraw(res.Packet.SubPacket("Entities"))
                Exit Sub
            Else
                ' No items found
                res.Packet.Value("Description") = QT("No calls to display")
            End If
        End If
        m_Grid.Rows.Clear()
        Dim iRowNo = m_Grid.Rows.Add(Resources.resBlank, Resources.resBlank, "", "", res.ErrorText, "", "")
        m_Grid.Rows(iRowNo).Height = 40
        m_Grid.Rows(iRowNo).DefaultCellStyle.SelectionBackColor = Color.White
        ' A Nothing Tag makes the click, selection and suggestion handlers ignore the message row.
        m_Grid.Rows(iRowNo).Tag = Nothing
        RaiseEvent PageChanged()
        Exit Sub

PROC_ERR:
        Common.DealError(Err.Description & " @ CallHistory.GetCalls_Async")
        Resume Next
    End Sub
    Private Delegate Sub Delegate_GetCalls_Result(ByVal res As dbResult)

    Private Sub CallHistory_Disposed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        On Error GoTo PROC_ERR
        ' Also called from each Initialize overload, not only on disposal, to release the monitor
        ' and device handler before reuse.
        If Len(m_MonitorId) > 0 And Not gSession Is Nothing Then
            gSession.dbMonitorEnd(m_MonitorId)
        End If
        m_MonitorId = ""
        If Not m_Device Is Nothing Then
            RemoveHandler m_Device.DeviceEvent, AddressOf Device_DeviceEvent
            m_Device = Nothing
        End If
        Exit Sub

PROC_ERR:
        Common.DealError(Err.Description & "  @  CallHistory_Disposed")
        Resume Next
    End Sub

    Private Sub m_Grid_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles m_Grid.CellContentClick
        On Error GoTo PROC_ERR
        ' Header cells have a negative row index and are ignored.
        If e.RowIndex < 0 Then Exit Sub

        Dim Conn As dbPacket = m_Grid.Rows(e.RowIndex).Tag
        If Conn Is Nothing Then Exit Sub
        If Not Conn.Valid Then Exit Sub

        ' Handle clicks in certain columns
        If e.ColumnIndex = 3 Then
            If Not m_Device Is Nothing Then
                If m_Device.State = "OFFHOOK" Then
                    m_Device.SetupTransfer("*", Conn.Value("DialTel"))
                Else
                    m_Device.MakeCall(Conn.Value("DialTel"))
                End If
            End If
        ElseIf e.ColumnIndex = 4 Then

            If Not m_Device Is Nothing Then
                Dim Actions As dbPacket
                Dim xPkt = Conn.SubPacket("Data", True)

                Actions = xPkt.SubPacket("\#1\Actions\#1")
                If Not Actions Is Nothing AndAlso Actions.Valid Then
                    DeviceAction(Actions.Value("Action"))
                    Exit Sub
                Else
                    xPkt = Conn.SubPacket("!Contact")
                    If Not xPkt Is Nothing And Len(xPkt.Value("ForeignId")) > 0 Then
                        DeviceAction("DeviceAction(Action=ShowContact,DeviceId=" & Conn.Value("AccountId") & ",ContactId=" & xPkt.Value("ForeignId") & ")")
                    Else
                        If GetBrandingInteger("HideInternalAb") = 0 And GetBrandingInteger("ReadOnlyAb") = 0 Then
                            DeviceAction("DeviceAction(Action=CreateContact,Tel=" & Conn.Value("DialTel") & ",Town=" & Conn.Value("DialName") & ")")
                        End If
                    End If
                End If
            End If
        End If
        Exit Sub

PROC_ERR:
        Common.DealError(Err.Description & " @ CallHistory.m_Grid_CellContentClick")
        Resume Next
    End Sub
    Private Sub Grid_CellMouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles m_Grid.CellMouseClick

        Dim Conn As dbPacket
        Dim rCell As Rectangle
        Dim bOpen As Boolean

        On Error GoTo PROC_ERR
        If e.RowIndex < 0 Then Exit Sub

        Conn = m_Grid.Rows(e.RowIndex).Tag

        If e.Button = Windows.Forms.MouseButtons.Left Then
            ' Only rows whose packet has Open set to Y or N toggle; the highlighted icon variants
            ' are used because the pointer is over the cell.
            If e.ColumnIndex = 0 AndAlso Not Conn Is Nothing Then
                If Conn.Value("Open") = "Y" Then
                    m_Grid.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = My.Resources.TreeClosedHi
                    Conn.Value("Open") = "N"
                    bOpen = False
                ElseIf Conn.Value("Open") = "N" Then
                    m_Grid.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = My.Resources.TreeOpenHi
                    Conn.Value("Open") = "Y"
                    bOpen = True
                Else
                    Exit Sub
                End If

                ' Rows from the one after the group row onward are shown or hidden by
                ' GridRowsOpenClose.
                GridRowsOpenClose(m_Grid, e.RowIndex + 1, bOpen)

            End If
            Exit Sub
        End If

        If e.Button = Windows.Forms.MouseButtons.Right Then
            ' The clicked row is selected first so the menu refers to it; the menu appears at the
            ' click point, 14 pixels higher.
            m_Grid.Rows(e.RowIndex).Selected = True
            ' Display Context menu
            rCell = m_Grid.GetCellDisplayRectangle(e.ColumnIndex, e.RowIndex, True)
            ContactMenu(m_Grid.Rows(e.RowIndex).Tag, New Point(rCell.Left + e.X, rCell.Top + e.Y - 14))
            Exit Sub
        End If
        Exit Sub

PROC_ERR:
        Common.DealError(Err.Description & " @ CallHistory.Grid_CellMouseClick")
        Resume Next
    End Sub

    ' Produce Contact menu to dispaly to user
    Private Sub ContactMenu(ByVal xConn As dbPacket, ByVal mnuLocation As Point)
        Dim tsDial As ToolStripMenuItem
        Dim tsMenu As ContextMenuStrip
        Dim tsItem As ToolStripMenuItem
        Dim xData As dbPacket
        Dim xPacket As dbPacket
        Dim xAction As dbPacket
        Dim bFound As Boolean

        On Error GoTo PROC_ERR

        If xConn Is Nothing Then Exit Sub

        xData = xConn.SubPacket("Data", True)

        'Set up menu
        tsMenu = New ContextMenuStrip
        tsMenu.Font = Me.Font

        ' Without a DialTel no dial item is added. When the device is off hook a consult item
        ' replaces Dial; its tag carries the number after "(" for ts_Click.
        If Len(xConn.Value("DialTel")) > 0 Then
            If Not m_Device Is Nothing AndAlso m_Device.State = "OFFHOOK" Then
                tsDial = New ToolStripMenuItem(trConsult, Resources.GetPicture("Consult16"), AddressOf ts_Click)
                tsDial.Tag = "Consult(" & xConn.Value("DialTel")
            Else
                tsDial = New ToolStripMenuItem(QT("&Dial", True), Resources.GetPicture("Dial16"), AddressOf ts_Click)
                tsDial.Tag = "Dial(" & xConn.Value("DialTel")
            End If
            tsMenu.Items.Add(tsDial)
        End If

        ' Add recording
        If IsTrue(xConn.Value("CallHistory\Recorded")) Then
            tsItem = New ToolStripMenuItem(QT("Play &recording", True), Resources.GetPicture("Recording16"), AddressOf ts_Click)
            tsItem.Tag = "PlayRecording(" & xConn.Value("CallHistoryId")
            tsMenu.Items.Add(tsItem)
        End If

        ' Show call is offered unless NoShow is true; ShowCall gets CallHistoryId, or the packet's
        ' own id when that is missing.
        If IsFalse(xConn.Value("NoShow", "0")) Then
            tsItem = New ToolStripMenuItem(QT("Show &call", True), Resources.GetPicture("Call16"), AddressOf ts_Click)
            tsItem.Tag = "ShowCall(" & xConn.Value("CallHistoryId", xConn.Id)
            tsMenu.Items.Add(tsItem)
        End If

        ' Each action of each Data subpacket becomes a menu item whose tag is the action string
        ' run by ts_Click.
        For Each xPacket In xData.SubPackets
            For Each xAction In xPacket.SubPacket("Actions").SubPackets

                tsItem = New ToolStripMenuItem("&" & QT(xAction.Value("Text"), True), Resources.GetPicture(xAction.Value("Picture", "ShowContact16")), AddressOf ts_Click)
                tsItem.Tag = xAction.Value("Action")
                tsMenu.Items.Add(tsItem)
                bFound = True
            Next
        Next

        ' When no actions were found a single contact item is chosen: none for class types CI and
        ' CU, Show contact when a ForeignId exists, otherwise New contact.
        If Not bFound Then
            xPacket = xConn.SubPacket("!Contact")

            If xPacket.Value("ClassType") = "CI" Or xPacket.Value("ClassType") = "CU" Then
                ' Local contacts get no contact entry
            ElseIf Not xPacket Is Nothing And Len(xPacket.Value("ForeignId")) > 0 Then
                tsItem = New ToolStripMenuItem(QT("&Show contact", True), Resources.GetPicture("Contact16"), AddressOf ts_Click)
                tsItem.Tag = "DeviceAction(Action=ShowContact,DeviceId=" & xConn.Value("AccountId") & ",ContactId=" & xPacket.Value("ForeignId") & ")"
                tsMenu.Items.Add(tsItem)
            Else
                ' When branding hides or locks the internal address book this returns before Show,
                ' so no menu appears for such rows.
                If GetBrandingInteger("HideInternalAb") <> 0 Or GetBrandingInteger("ReadOnlyAb") <> 0 Then Exit Sub

                tsItem = New ToolStripMenuItem(QT("&New contact", True), Resources.GetPicture("ContactNew16"), AddressOf ts_Click)
                tsItem.Tag = "DeviceAction(Action=CreateContact,Tel=" & xConn.Value("DialTel") & ",Town=" & xConn.Value("DialName") & ")"
                tsMenu.Items.Add(tsItem)
            End If
        End If

        tsMenu.Show(m_Grid, mnuLocation, ToolStripDropDownDirection.Right)
        Exit Sub

PROC_ERR:
        Common.DealError(Err.Description & "  @  ContactMenu")
        Resume Next
    End Sub
    Private Sub ts_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim xTypeParms As String
        Dim xParms As String
        On Error GoTo PROC_ERR
        xTypeParms = sender.tag & ""
        If Len(xTypeParms) = 0 Then Exit Sub
        ' Tags look like "Dial(0123": the text after the first "(" becomes the parameter "0123"
        ' and the text before it the command "Dial". A tag without "(" gives an empty parameter
        ' because "(" is appended before searching.
        xParms = Mid(xTypeParms, InStr(xTypeParms & "(", "(") + 1)
        xTypeParms = Strings.Left(xTypeParms, InStr(xTypeParms & "(", "(") - 1)

        Select Case UCase(xTypeParms)
            Case "DIAL"
                ' Without a control-level device the global gDevice is used; off hook, dialling
                ' becomes a transfer setup.
                If m_Device Is Nothing Then
                    If gDevice.State = "OFFHOOK" Then
                        CType(gDevice, UCClient.Interfaces.IDeviceTelephony).SetupTransfer("*", xParms)
                    Else
                        CType(gDevice, UCClient.Interfaces.IDeviceTelephony).MakeCall(xParms)
                    End If
                Else
                    If m_Device.State = "OFFHOOK" Then
                        m_Device.SetupTransfer("*", xParms)
                    Else
                        m_Device.MakeCall(xParms)
                    End If
                End If

            Case "CONSULT"
                If m_Device Is Nothing Then
                    CType(gDevice, UCClient.Interfaces.IDeviceTelephony).SetupTransfer("*", xParms)
                Else
                    m_Device.SetupTransfer("*", xParms)
                End If

            Case "SHOWCALL"
                ShowCall(xParms, Me.ParentForm)

            Case "PLAYRECORDING"
                PlayRecording(xParms)

            Case "DEVICEACTION"
                ' Device and multi actions receive the whole tag, not just the parameters.
                DeviceAction(sender.tag)

            Case "MULTIACTION"
                gTrayMenu.RaiseAction(sender.tag, New dbPacket)

        End Select
        Exit Sub

PROC_ERR:
        Common.DealError(Err.Description & "  @  tsDial_Click")
        Resume Next
    End Sub
    Private Sub Grid_CellMouseEnter(sender As Object, e As DataGridViewCellEventArgs) Handles m_Grid.CellMouseEnter
        Dim Conn As dbPacket

        On Error GoTo PROC_ERR
        If e.RowIndex < 0 Then Exit Sub
        Conn = m_Grid.Rows(e.RowIndex).Tag

        ' Only the tree icon column changes, switching to the highlighted icon while the pointer
        ' is over a group row.
        If e.ColumnIndex = 0 Then
            If Conn Is Nothing Then Exit Sub
            ' Row being Opened/Closed
            If Conn.Value("Open") = "Y" Then
                m_Grid.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = My.Resources.TreeOpenHi
            ElseIf Conn.Value("Open") = "N" Then
                m_Grid.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = My.Resources.TreeClosedHi
            End If

        End If
        Exit Sub

PROC_ERR:
        Common.DealError(Err.Description & "  @  Grid_CellMouseEnter")
        Resume Next
    End Sub

    Private Sub Grid_CellMouseLeave(sender As Object, e As DataGridViewCellEventArgs) Handles m_Grid.CellMouseLeave
        Dim Conn As dbPacket

        On Error GoTo PROC_ERR
        If e.RowIndex < 0 Then Exit Sub
        Conn = m_Grid.Rows(e.RowIndex).Tag
        If Conn Is Nothing Then Exit Sub

        ' Restores the normal tree icon matching the group's open state when the pointer leaves.
        If e.ColumnIndex = 0 Then
            ' Row being Opened/Closed
            If Conn.Value("Open") = "Y" Then
                m_Grid.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = My.Resources.TreeOpen
            ElseIf Conn.Value("Open") = "N" Then
                m_Grid.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = My.Resources.TreeClosed
            End If
        End If
        Exit Sub

PROC_ERR:
        Common.DealError(Err.Description & "  @  Grid_CellMouseLeave")
        Resume Next
    End Sub

    Public Sub Translate()
        On Error GoTo PROC_ERR
        UCClientUi.Translate(Me)
        UCClientUi.Translate(Navigation)
        ' In right-to-left languages the page arrows are swapped so "previous" still points
        ' backwards.
        If gTranslate.RightToLeft Then
            NavLeft.Image = Resources.GetPicture("PageRight")
            NavRight.Image = Resources.GetPicture("PageLeft")
        End If

        ' The date/time columns of the three grids share one translated header.
        DataGridViewTextBoxColumn1.HeaderText = QT("Date") & "/" & QT("Time")
        DataGridViewTextBoxColumn5.HeaderText = DataGridViewTextBoxColumn1.HeaderText
        colCall2.HeaderText = DataGridViewTextBoxColumn1.HeaderText
        Exit Sub

PROC_ERR:
        Common.DealError(Err.Description & "  @  CallHistory.Translate")
        Resume Next
    End Sub

    ' Load the formating from the member variable
    Public Sub LoadCustom()
        On Error GoTo PROC_ERR
        Dim sCols() As String
        Dim xGridCol As DataGridViewColumn
        Dim sRow As String

        ' Entry "colCall3,2,120" sets width 120 and display index 2; "colCall6,0,-1" hides the
        ' column and leaves its display index, since only values above 0 are applied. Widths below
        ' 10 become 10, and unknown column names are skipped.
        For Each sRow In Columns.Split(";")
            If Len(sRow) = 0 Then
                ' Do nothing
            Else
                sCols = sRow.Split(",")
                xGridCol = m_Grid.Columns(sCols(0))
                If xGridCol Is Nothing Then
                    ' Whoops... Continue
                Else
                    If Val(sCols(2)) = -1 Then
                        xGridCol.Visible = False
                    ElseIf Val(sCols(2)) = -2 Then
                        xGridCol.Visible = True
                    Else
                        xGridCol.Width = Math.Max(Val(sCols(2)), 10)
                    End If
                    If Val(sCols(1)) > 0 Then
                        xGridCol.DisplayIndex = Val(sCols(1))
                    End If
                End If
            End If
        Next
        Exit Sub

PROC_ERR:
        Common.DealError(Err.Description & " @ CallHistory.LoadCustom")
        Resume Next
    End Sub

    Private Sub Navigation_Paint(sender As System.Object, e As System.Windows.Forms.PaintEventArgs) Handles Navigation.Paint
        On Error GoTo PROC_ERR
        Dim g As Graphics = e.Graphics
        Dim xPen As New Pen(Color.FromArgb(171, 173, 179))

        ' Draws one-pixel vertical lines at the left and right edges, using the whole control's
        ' size.
        g.DrawLine(xPen, Me.Width - 1, 0, Me.Width - 1, Me.Height - 1)
        g.DrawLine(xPen, 0, 0, 0, Me.Height - 1)
        xPen.Dispose()
        Exit Sub

PROC_ERR:
        Common.DealError(Err.Description & " @ CallHistory.CallHistory_Paint")
        Resume Next
    End Sub

    Public Function ConfigureFilter(sCaption As String, xFilter As dbPacket) As dbResult
        On Error GoTo PROC_ERR
        Dim dlgFilter As New frmCallFilter
        ' Without a filter argument the dialog starts from the current filter.
        If xFilter Is Nothing Then xFilter = m_Filter
        ConfigureFilter = dlgFilter.ConfigureFilter(sCaption, xFilter)

        If ConfigureFilter.Success Then
            ' The dialog's Filter subpacket replaces the XML of the existing m_Filter object
            ' rather than replacing the object, and the current page is then reloaded.
            CType(m_Filter, dbPacket).XmlElement("") = ConfigureFilter.Packet.SubPacket("Filter", True).XmlElement("")
            NavPage_TextChanged(Nothing, Nothing)
        End If
        Exit Function

PROC_ERR:
        Common.DealError(Err.Description & " @ CallHistory.ConfigureFilter")
        Resume Next
    End Function
    Public ReadOnly Property Grid As DataGridView
        Get
            Grid = m_Grid
        End Get
    End Property

    Public Property Filter As dbFilter
        Set(value As dbFilter)
            ' Assigning a filter immediately reloads the current page with it.
            m_Filter = value

            NavPage_TextChanged(Nothing, Nothing)
        End Set
        Get
            Filter = m_Filter
        End Get
    End Property

    Private Sub m_Device_DeviceEvent(Packet As dbPacket) Handles m_Device.DeviceEvent
        On Error GoTo PROC_ERR
        Select Case UCase(Packet.Value("Event"))
            ' When the device reports ready, the control is set up again for the same device on
            ' the UI thread.
            Case "READY"
                If Me.InvokeRequired Then
                    BeginInvoke(New Delegate_DeviceEvent(AddressOf m_Device_DeviceEvent), Packet)
                Else
                    Initialize(m_Device)
                End If

            Case "NOTREADY"


        End Select
        Exit Sub

PROC_ERR:
        Common.DealError(Err.Description & " @ PresenceView.m_Device_DeviceEvent")
        Resume Next
    End Sub

    Private Delegate Sub Delegate_DeviceEvent(Packet As dbPacket)
    Public ReadOnly Property GridHandle As IntPtr
        Get
            ' Returns an empty handle when no grid has been chosen yet.
            If m_Grid Is Nothing Then Return Nothing
            GridHandle = m_Grid.Handle
        End Get

    End Property

    Private Sub grd_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles grdDevice.KeyUp, grdConnection.KeyUp, grdCalls.KeyUp
        ' Translate keyboard commands
        Dim bOpen As Boolean

        On Error GoTo PROC_ERR

        ' Handle open/close conversation tree
        Dim grd As DataGridView = sender
        ' Only Left and Right are handled: Left collapses and Right expands the selected group
        ' row.
        Select Case e.KeyCode
            Case Keys.Left, Keys.Right
            Case Else
                Exit Sub
        End Select

        If sender.SelectedRows.Count = 0 Then Exit Sub
        Dim Conn As dbPacket = grd.SelectedRows(0).Tag
        If Conn Is Nothing Then Exit Sub
        ' Call rows have no Open value, so only group rows are toggled.
        If Len(Conn.Value("Open")) = 0 Then Exit Sub

        If e.KeyCode = Keys.Left Then
            grd.SelectedRows(0).Cells(0).Value = My.Resources.TreeClosed
            Conn.Value("Open") = "N"
            bOpen = False
        Else
            grd.SelectedRows(0).Cells(0).Value = My.Resources.TreeOpen
            Conn.Value("Open") = "Y"
            bOpen = True
        End If

        GridRowsOpenClose(grd, grd.SelectedRows(0).Index + 1, bOpen)
        Exit Sub

PROC_ERR:
        Common.DealError(Err.Description & " @ CallHistory.grd_KeyUp")
        Resume Next
    End Sub

    Public Sub DoSearch(ByVal sText As String)
        On Error GoTo PROC_ERR
        Exit Sub

PROC_ERR:
        Common.DealError(Err.Description & " @ CallHistory.DoSearch")
        Resume Next
    End Sub

    Public Function GetSuggestionText(ByVal sStart As String) As String
        On Error GoTo PROC_ERR
        ' Returns the selected call's DialName, or "" for group, message and invalid rows.
        Dim Conn As dbPacket = m_Grid.SelectedRows(0).Tag
        If Conn Is Nothing Then Return ""
        If Not Conn.Valid Then Return ""
        If Len(Conn.Value("Open")) > 0 Then Return ""

        Return Conn.Value("DialName")

PROC_ERR:
        Common.DealError(Err.Description & " @ CallHistory.GetSuggestionText")
        Resume Next
    End Function

    Public Function GetSuggestionTel() As String
        On Error GoTo PROC_ERR
        ' Returns the selected call's DialTel, or "" for group, message and invalid rows.
        Dim Conn As dbPacket = m_Grid.SelectedRows(0).Tag
        If Conn Is Nothing Then Return ""
        If Not Conn.Valid Then Return ""
        If Len(Conn.Value("Open")) > 0 Then Return ""

        Return Conn.Value("DialTel")

PROC_ERR:
        Common.DealError(Err.Description & " @ CallHistory.GetSuggestionTel")
        Resume Next
    End Function
    Public Sub MoveUpDown(kUpDown As Integer, e As System.Windows.Forms.KeyEventArgs)
        On Error GoTo PROC_ERR
        Dim uiKeyData As Integer = 0
        ' Sends a key-down and then a key-up for the given key code to the grid so it moves its
        ' selection as if the key were pressed.
        Win32.SendMessage(CInt(GridHandle), WM_KEYDOWN, CType(kUpDown, UInt16), uiKeyData)
        ' 0 minus &H40000000 is &HC0000000 as a 32-bit value, setting bits 30 and 31 of lParam,
        ' which a key-up message carries.
        Win32.SendMessage(CInt(GridHandle), WM_KEYUP, CType(kUpDown, UInt16), uiKeyData - &H40000000)
        Exit Sub

PROC_ERR:
        Common.DealError(Err.Description & " @ CallHistory.MoveUpDown")
        Resume Next
    End Sub

    Private Sub m_Grid_ColumnWidthChanged(sender As Object, e As DataGridViewColumnEventArgs) Handles m_Grid.ColumnWidthChanged
        On Error GoTo PROC_ERR
        ' Each width change is saved under the shared "Call" key that InitializeGrid reads.
        SetColumnWidths(Grid, "Call")
        Exit Sub

PROC_ERR:
        Common.DealError(Err.Description & " @ CallHistory.m_Grid_ColumnWidthChanged")
        Resume Next
    End Sub

    Private Sub m_Grid_SelectionChanged(sender As Object, e As System.EventArgs) Handles m_Grid.SelectionChanged
        Dim Conn As dbPacket
        On Error GoTo PROC_ERR
        If m_Grid.SelectedRows.Count = 0 Then Exit Sub

        ' Ignore Group Rows
        Conn = m_Grid.SelectedRows(0).Tag
        If Conn Is Nothing Then Exit Sub
        If Not Conn.Valid Then Exit Sub
        If Len(Conn.Value("Open")) > 0 Then Exit Sub

        ' Connection selected
        RaiseEvent SelectionChanged(Conn)
        Exit Sub

PROC_ERR:
        Common.DealError(Err.Description & " @ CallHistory.m_Grid_SelectionChanged")
        Resume Next
    End Sub


    Private Sub NavFilter_Click(sender As System.Object, e As System.EventArgs) Handles NavFilter.Click
        On Error GoTo PROC_ERR
        ' The parent form's cancel button is detached while the filter dialog is open and put back
        ' afterwards.
        Dim xAcceptButton As Button = Me.ParentForm.CancelButton
        Dim xRes As dbResult
        Me.ParentForm.CancelButton = Nothing
        xRes = ConfigureFilter("", Nothing)
        Me.ParentForm.CancelButton = xAcceptButton
        If xRes.Success Then
            ' The filter caption is updated only when the dialog succeeds; a cancelled dialog
            ' leaves the old caption.
            NavFilter.Text = QT("&Filter", True) & ": " & xRes.Value("FilterText")
        End If
        Exit Sub

PROC_ERR:
        Common.DealError(Err.Description & " @ CallHistory.NavFilter_Click")
        Resume Next
    End Sub

    Private Sub CallHistory_Resize(sender As Object, e As System.EventArgs) Handles MyBase.Resize
        On Error GoTo PROC_ERR
        ' All three grids are sized alike, filling the control above the navigation bar, so
        ' whichever one is visible fits.
        Me.grdCalls.Size = New Size(Me.Width, Me.Height - Navigation.Height)
        grdConnection.Size = grdCalls.Size
        grdDevice.Size = grdCalls.Size
        Exit Sub

PROC_ERR:
        Common.DealError(Err.Description & " @ CallHistory.Resize")
        Resume Next
    End Sub
    Property NavigationVisible As Boolean
        Set(value As Boolean)
            Navigation.Visible = value
            ' Hiding the bar docks all three grids to fill the control; showing it again does not
            ' undock them.
            If Not value Then
                grdCalls.Dock = DockStyle.Fill
                grdConnection.Dock = DockStyle.Fill
                grdDevice.Dock = DockStyle.Fill
            End If
        End Set
        Get
            NavigationVisible = Navigation.Visible
        End Get
    End Property

End Class
