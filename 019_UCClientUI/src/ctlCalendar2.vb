' Shows a month calendar for a peer, bolds the days that have appointments and lists the titles
' that fall inside a date window as RTF text. Initialize stores the peer packet and starts the
' first Redraw. Picking a date moves the window and redraws. Redraw hands the appointment query to
' a thread-pool thread, which builds the text and passes it to SetText. SetText then moves the
' update back onto the UI thread. Each handler reports errors through Common.DealError and resumes
' at the next statement.
Imports System.Threading
Imports UCClient

Public Class ctlCalendar2
    Private m_Date1 As Date = Now
    Private m_Date2 As Date = DateAdd(DateInterval.Day, 4, Now)

    ''' <summary>
    ''' True only until the first Redraw, which sets the window to today through four days ahead;
    ''' later windows come from the selected date.
    ''' </summary>
    Private m_reset As Boolean = True

    Private m_Peer As New dbPacket

    Public Sub Initialize(ByVal xPeer As dbPacket)
        On Error GoTo Cleanup

        m_Peer = xPeer

        Redraw()

        calMon.Visible = True

        ctlCalendar_Resize(Nothing, Nothing)
        Exit Sub
Cleanup:
        Common.DealError(Err.Description & "  @  ctlCalendar2.Initialize")
        Resume Next
    End Sub

    Public Sub Redraw()
        On Error GoTo Cleanup

        If m_reset Then
            m_Date1 = Now
            m_Date2 = DateAdd(DateInterval.Day, 4, Now)

            m_reset = False
        End If

        ' Redraw returns before the text changes, because the query and list building run off the
        ' UI thread.
        ThreadPool.QueueUserWorkItem(AddressOf Redraw_Async)
        Exit Sub
Cleanup:
        Common.DealError(Err.Description & " @ ctlCalendar.Redraw")
        Resume Next
    End Sub

    Public Sub Redraw_Async(ByVal state As Object)
        On Error GoTo Cleanup

        Dim dBoldDates() As Date
        Dim bFirstTry As Boolean

        Dim m_List As New Text.StringBuilder("")

        Static m_Exchange As String = ""
        ' Starts as "#" so the first result, even an empty one, always differs and gets displayed.
        Static m_CurText2 As String = "#"

        Dim m_curDate As Date
        Dim m_CalRes As dbResult = Nothing

        Dim m_CalApp As dbPacket
        Dim m_LastDate As Date
        ' Slot 0 holds the default Date and is the first value compared against, so the array
        ' always has at least one element.
        ReDim dBoldDates(0)
        bFirstTry = True

        m_curDate = New Date(calMon.SelectionStart.Year, calMon.SelectionStart.Month, 1)

        Dim oPacket = New dbPacket("Packet")
        oPacket.Value("User") = m_Peer.Value("Email")
        m_CalRes = UCClientUi.gSession.dbCommand("SYSTEMPAGE", "GetAppointments", oPacket)

        m_LastDate = New Date
        'show Current and future appts
        If m_CalRes.ErrorCode = "NOTREADY" Then
            m_List.AppendLine("Loading calendar" & vbNewLine & "Please wait...")
            bFirstTry = False

        ElseIf m_CalRes.Success Then
            m_List.AppendLine("\b " + UCClientUi.QT("Appointments") + " \b0 ")
            bFirstTry = False
            If m_CalRes.Entities.Count > 0 Then
                For Each m_CalApp In m_CalRes.Entities
                    m_curDate = CDate(m_CalApp.Value("DateStart")).Date

                    ' A date is appended only when it differs from the last one added, so
                    ' back-to-back appointments on one day give a single bold entry.
                    If m_curDate <> dBoldDates(UBound(dBoldDates)) Then
                        ReDim Preserve dBoldDates(UBound(dBoldDates) + 1)
                        dBoldDates(UBound(dBoldDates)) = m_curDate
                    End If

                    ' The window is half-open: with m_Date1 on the 10th and m_Date2 on the 14th,
                    ' titles from the 10th to the 13th are listed.
                    If m_curDate >= m_Date1.Date And m_curDate < m_Date2.Date Then
                        ' A blank line separates titles of different days.
                        If m_LastDate <> m_curDate And m_List.Length > 0 Then
                            m_List.AppendLine()
                        End If

                        m_LastDate = m_curDate
                        m_List.AppendLine(RtfEscape(m_CalApp.Value("Title")))
                    End If
                Next
            Else
                m_List.AppendLine(UCClientUi.QT("(None)"))
            End If
            m_List.AppendLine()
        End If

        ' Only the text is compared, so SetText runs just when the listed text changes.
        If m_CurText2 <> m_List.ToString Then
            m_CurText2 = m_List.ToString
            SetText(dBoldDates, m_List.ToString)
        End If
        Exit Sub
Cleanup:
        Common.DealError(Err.Description & " @ ctlCalendar.Redraw_Async")
        Resume Next
    End Sub

    Public Sub SetText(ByVal ds() As Date, ByVal sText As String)
        On Error GoTo Cleanup
        ' From a worker thread, BeginInvoke posts this same call with ds and sText to the UI
        ' thread and returns at once.
        If Me.InvokeRequired Then
            Me.BeginInvoke(New Delegate_SetText(AddressOf SetText), ds, sText)
            Exit Sub
        End If
        calMon.BoldedDates = ds

        ' Each line break from AppendLine becomes an RTF \par. The \b markers added for the
        ' heading pass through as bold formatting.
        InfoBody.Rtf = "{\rtf1\ansi\deff0{\fonttbl{\f0\fnil\fcharset0 Segoe UI;}} \viewkind4\uc1\pard\lang2057\f0\fs18 \par " & Replace(sText, vbCrLf, "\par ") & " }"
        Exit Sub
Cleanup:
        Common.DealError(Err.Description & "  @  ctlCalendar.SetText")
        Resume Next
    End Sub

    Private Sub ctlCalendar_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        On Error GoTo Cleanup

        Exit Sub
Cleanup:
        Common.DealError(Err.Description & "  @  ctlCalendar.Paint")
        Resume Next
    End Sub

    Private Sub ctlCalendar_Resize(sender As Object, e As System.EventArgs) Handles Me.Resize
        On Error GoTo Cleanup
        ' Centres the calendar horizontally, and the link is aligned with its left edge.
        calMon.Left = (Me.Width / 2) - (calMon.Width / 2)

        lnkCreate.Left = calMon.Left

        Exit Sub
Cleanup:
        Common.DealError(Err.Description & "  @  ctlCalendar.Resize")
        Resume Next
    End Sub
    Private Sub calMon_DateChanged(sender As System.Object, e As System.Windows.Forms.DateRangeEventArgs) Handles calMon.DateChanged
        On Error GoTo Cleanup

        ' A range change goes through the same path as a click, so both raise DateChanged and
        ' redraw.
        calMon_DateSelected(sender, e)
        Exit Sub
Cleanup:
        Common.DealError(Err.Description & "  @  ctlCalendar.calMon_DateChanged")
        Resume Next
    End Sub
    Public Event DateChanged(ByVal dDate As Date)
    Private Sub calMon_DateSelected(sender As Object, e As System.Windows.Forms.DateRangeEventArgs) Handles calMon.DateSelected
        On Error GoTo Cleanup

        RaiseEvent DateChanged(e.Start)

        m_Date1 = e.Start()
        ' The window covers seven days: selecting the 3rd lists the 3rd to the 9th.
        m_Date2 = DateAdd(DateInterval.Day, 7, m_Date1)


        Redraw()

        Exit Sub
Cleanup:
        Common.DealError(Err.Description & "  @  ctlCalendar.Resize")
        Resume Next
    End Sub

    ''' <summary>
    ''' Matches SetText's signature so that BeginInvoke can re-enter it.
    ''' </summary>
    Public Delegate Sub Delegate_SetText(ByVal ds() As Date, ByVal sText As String)
End Class
