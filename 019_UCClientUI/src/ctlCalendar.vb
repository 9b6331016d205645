' A user control that shows a month calendar with bolded appointment dates and an RTF summary of
' appointments in a date range plus upcoming tasks. Initialize stores the device and config, then
' Redraw queues Redraw_Async on the thread pool with a fresh generation number. Redraw_Async
' queries the device off the UI thread and builds the text. PostText keeps only the newest and
' changed result under a lock and hands it to SetText, which marshals to the UI thread. Picking a
' date raises DateChanged, moves the range and redraws.
Imports System.Threading
Imports System.Text
Imports UCClient

Public Class ctlCalendar
    ''' <summary>
    ''' Raised with the start of the new selection, before the range is updated and the redraw is
    ''' queued.
    ''' </summary>
    Public Event DateChanged(dDate As Date)

    'Control properties
    Dim m_device As Interfaces.IDeviceCalendar
    Dim m_Config As New dbPacket
    ''' <summary>
    ''' The initial range runs from now to four days later; selecting a date later widens it to
    ''' seven days.
    ''' </summary>
    Dim m_Date1 As Date = Now
    Dim m_Date2 As Date = DateAdd(DateInterval.Day, 4, Now)
    ' Each Redraw takes a new number, and only the latest one may update the view.
    Private m_RedrawGen As Integer = 0
    Private ReadOnly m_RedrawLock As New Object
    ''' <summary>
    ''' Holds the last text posted, not a hash; it starts as "#" so that the first result is posted
    ''' even when it is empty.
    ''' </summary>
    Private m_LastHash As String = "#"
#Region "Fix to solve redraw issues"
    ''' <summary>
    ''' The first Redraw resets the range from the current time and clears this flag, so later date
    ''' selections are not overwritten.
    ''' </summary>
    Private m_reset As Boolean = True

#End Region


    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Function Initialize(_Device As Interfaces.IDeviceCalendar, xConfig As dbPacket) As Boolean
        On Error GoTo errorhandler

        ' The device must be stored before Redraw, because Redraw_Async calls m_device.
        m_device = _Device
        m_Config = xConfig
        InfoBody.BackColor = Me.BackColor
        Redraw()
        calMon.Visible = True
        ' The resize handler is called directly to lay out the calendar, link and text once the
        ' calendar is visible.
        ctlCalendar_Resize(Nothing, Nothing)
        Return True
errorhandler:
        DealError(Err.Description & "  @  ctlCalendar.Initialize")
        Resume Next
    End Function

    Sub Redraw()
        On Error GoTo errorhandler

#Region "Fix to solve redraw issues"
        If m_reset Then
            m_Date1 = Now
            m_Date2 = DateAdd(DateInterval.Day, 4, Now)
            m_reset = False
        End If
#End Region

        Dim Mgr As New AccountManagement("IDeviceCalendar")
        ' The create link shows only when AccountManagement reports at least one "IDeviceCalendar"
        ' account.
        lnkCreate.Visible = Mgr.Count > 0

        ' Interlocked.Increment returns the new count, which is passed as the work item's state;
        ' if Redraws 1 and 2 overlap and 1 finishes last, PostText sees 1 differ from 2 and
        ' discards it.
        ThreadPool.QueueUserWorkItem(AddressOf Redraw_Async, Interlocked.Increment(m_RedrawGen))

        Exit Sub
errorhandler:
        DealError(Err.Description & " @ ctlCalendar.Redraw")
        Resume Next
    End Sub

    Delegate Sub Delegate_SetText(ds() As Date, sText As String)

#Region "Async"
    Sub Redraw_Async(state As Object)
        On Error GoTo errorhandler

        Dim bReady As Boolean = True
        Dim bCalReady As Boolean = True
        Dim bTasksReady As Boolean = True
        Dim sb As New StringBuilder("")

        Dim xRes As dbResult = Nothing
        Dim xRec As dbPacket
        Dim dDate, dMon As Date
        dDate = New Date
        ' The bolded-date array starts with one default Date element, which stays in the list
        ' passed to the calendar.
        Dim ds(0) As Date
        Static sLastText As String = ""




        'Get calendar entries
        If bCalReady Then
            ' Appointments are fetched for the whole month of the current selection, from its
            ' first day to the first day of the next month, up to 100 entries.
            dMon = New Date(calMon.SelectionStart.Year, calMon.SelectionStart.Month, 1)
            xRes = m_device.GetAppointments(dMon, DateAdd(DateInterval.Month, 1, dMon), 100)
            dDate = New Date
            ' "NOTREADY" shows a loading message; any other failure adds nothing for this section.
            If xRes.ErrorCode = "NOTREADY" Then
                sb.AppendLine("Loading calendar" & vbCrLf & "Please wait...")
                bReady = False
            ElseIf xRes.Success Then
                ' "\b" and "\b0" are RTF bold markers that survive into the document SetText
                ' builds.
                sb.AppendLine("\b " & QT("Appointments") & " \b0 ")
                bReady = False
                If xRes.Entities.Count > 0 Then
                    For Each xRec In xRes.Entities
                        dMon = CDate(xRec.Value("DateStart")).Date
                        ' Only consecutive duplicates are collapsed: entries dated 3rd, 3rd, 5th
                        ' add 3rd and 5th.
                        If dMon <> ds(UBound(ds)) Then
                            ReDim Preserve ds(UBound(ds) + 1)
                            ds(UBound(ds)) = dMon
                        End If
                        ' The range includes m_Date1's day and excludes m_Date2's; selecting the
                        ' 10th lists the 10th through the 16th.
                        If dMon >= m_Date1.Date And dMon < m_Date2.Date Then   'Only add if within range
                            ' Once the header is written the buffer is never empty, so a blank
                            ' line separates each new day's titles.
                            If dMon <> dDate And sb.Length > 0 Then sb.AppendLine()  'Empty line before date
                            dDate = dMon
                            sb.AppendLine(RtfEscape(xRec.Value("Title")))
                        End If
                    Next
                Else
                    sb.AppendLine(QT("(None)"))
                End If
                sb.AppendLine()
            End If
        End If

        'Get tasks entries
        If bTasksReady Then
            ' Tasks cover the next seven days from now, up to 25; the device object must also
            ' implement IDeviceTasks.
            xRes = DirectCast(m_device, Interfaces.IDeviceTasks).GetTasks(Now, DateAdd(DateInterval.Day, 7, Now), 25)
            dDate = New Date
            If xRes.ErrorCode = "NOTREADY" Then
                If sb.Length > 0 Then sb.AppendLine()
                sb.AppendLine("Loading tasks" & vbCrLf & "Please wait...")
                bReady = False
            ElseIf xRes.Success Then
                sb.AppendLine("\b " & QT("Tasks") & " \b0 ")
                bReady = False
                If xRes.Entities.Count > 0 Then
                    For Each xRec In xRes.Entities
                        dDate = CDate(xRec.Value("Date")).Date
                        sb.AppendLine(RtfEscape(xRec.Value("Title")))
                    Next
                Else
                    sb.AppendLine(QT("(None)"))
                End If
                sb.AppendLine()
            End If
        End If

        'Only redraw contents if changed
        PostText(CInt(state), ds, sb.ToString)

        Exit Sub
errorhandler:
        DealError(Err.Description & " @ ctlCalendar.Redraw_Async")
        Resume Next
    End Sub

    Sub SetText(ds() As Date, sText As String)
        On Error GoTo errorhandler

        ' BeginInvoke queues this same method on the UI thread with the same arguments, where the
        ' Else branch then runs.
        If Me.InvokeRequired Then
            BeginInvoke(New Delegate_SetText(AddressOf SetText), ds, sText)
        Else
            calMon.BoldedDates = ds
            ' Each CRLF written by AppendLine becomes an RTF paragraph break, and the text is
            ' wrapped in a Segoe UI document at \fs18, which is 9 points since RTF font sizes are
            ' in half-points.
            InfoBody.Rtf = "{\rtf1\ansi\deff0{\fonttbl{\f0\fnil\fcharset0 Segoe UI;}} \viewkind4\uc1\pard\lang2057\f0\fs18 \par " & Replace(sText, vbCrLf, "\par ") & " }"

        End If
        Exit Sub
errorhandler:
        DealError(Err.Description & "  @  ctlCalendar.SetText")
        Resume Next
    End Sub

    Private Sub PostText(gen As Integer, ds() As Date, sText As String)
        ' The lock keeps the generation check and the m_LastHash compare and update atomic when
        ' two pool threads finish together.
        SyncLock m_RedrawLock
            If gen = m_RedrawGen AndAlso Not m_LastHash = sText Then
                m_LastHash = sText
                SetText(ds, sText)
            End If
        End SyncLock
    End Sub

#End Region

    'Event handlers

    Private Sub ctlCalendar_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        On Error GoTo errorhandler

        Exit Sub
errorhandler:
        DealError(Err.Description & "  @  ctlCalendar.Paint")
        Resume Next
    End Sub

    Private Sub ctlCalendar_Resize(sender As Object, e As System.EventArgs) Handles Me.Resize
        On Error GoTo errorhandler

        ' The calendar is centred horizontally, the link sits directly under it, and the text box
        ' fills the remaining height.
        calMon.Left = CInt(Width / 2 - calMon.Width / 2)
        lnkCreate.Left = calMon.Left
        lnkCreate.Top = calMon.Bottom
        InfoBody.Top = lnkCreate.Bottom
        InfoBody.Height = Me.Height - InfoBody.Top

        Exit Sub
errorhandler:
        DealError(Err.Description & "  @  ctlCalendar.Resize")
        Resume Next
    End Sub

    Private Sub calMon_DateChanged(sender As Object, e As DateRangeEventArgs) Handles calMon.DateChanged
        On Error GoTo errorhandler

        ' A date change is handled exactly like a date selection.
        calMon_DateSelected(sender, e)

        Exit Sub
errorhandler:
        DealError(Err.Description & "  @  ctlCalendar.calMon_DateChanged")
        Resume Next
    End Sub

    Private Sub calMon_DateSelected(sender As Object, e As DateRangeEventArgs) Handles calMon.DateSelected
        On Error GoTo errorhandler

        RaiseEvent DateChanged(e.Start)
        m_Date1 = e.Start
        ' A selection always gives a seven-day window from the selected start.
        m_Date2 = DateAdd(DateInterval.Day, 7, m_Date1)
        Redraw()

        Exit Sub
errorhandler:
        DealError(Err.Description & "  @  ctlCalendar.Resize")
        Resume Next
    End Sub

    Private Sub lnkCreate_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkCreate.LinkClicked
        On Error GoTo errorhandler

        Dim xParams As New dbPacket
        xParams.Value("Date") = m_Date1
        ' The action is sent through the device cast to IDeviceContacts, with the range start as
        ' the "Date" parameter.
        DirectCast(m_device, Interfaces.IDeviceContacts).DoAction("CreateAppointment", "", xParams)
        Exit Sub
errorhandler:
        DealError(Err.Description & "  @  ctlCalendar.lnkCreate_LinkClicked")
        Resume Next
    End Sub
End Class
