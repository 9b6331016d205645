' Shows a modal dialog that turns a call-history filter packet into day, direction, answered,
' external, hour-range and duration choices, and back again. ConfigureFilter fills the four combo
' lists through Init, selects the ids stored in the given packet, shows the form and returns
' m_Result once it closes. OK_Click builds a fresh "Filter" packet whose entries carry SQL
' expressions and operators over CallHistory columns, plus a readable summary, and stores it in
' m_Result as SUCCESS. Hours are kept in the packet as UTC hours of today's date and shown as
' local hours.
Option Strict Off
Option Explicit On

Imports UCClient

Friend Class frmCallFilter
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Stays FAILURE/ABORTED unless OK_Click completes, so Cancel or closing the window makes
    ''' ConfigureFilter return this value.
    ''' </summary>
    Private m_Result As New dbResult("FAILURE", "ABORTED")


    Public Function ConfigureFilter(ByVal sCaption As String, ByVal xFilter As dbPacket) As dbResult
        ' Errors are logged by DealError and execution resumes at the next statement, so one bad
        ' stored value does not stop the dialog from showing.
        On Error GoTo Failed
        Translate(Me)

        If xFilter Is Nothing Then
            xFilter = New dbPacket("Filter")
        End If

        ' Init must fill the combo lists before SetComboId can select the stored ids in them.
        Init()

        ' An empty caption falls back to the translated word "Filter".
        If Len(sCaption) = 0 Then
            sCaption = QT("Filter")
        End If
        Me.Text = sCaption

        Common.SetComboId(cmbDay, xFilter.Value("Day"))
        Common.SetComboId(cmbDirection, xFilter.Value("CallHistory.Direction"))
        Common.SetComboId(cmbAnswered, xFilter.Value("CallHistory.Missed"))
        Common.SetComboId(cmbExternal, xFilter.Value("CallHistory.External"))

        ' The stored hour is a UTC hour. Building a DateTime for today with that hour and calling
        ' ToLocalTime, which treats the unspecified kind as UTC, gives the local hour. For
        ' example, with a UTC+2 offset today, a stored "7" shows as 9.
        If Len(xFilter.Value("!Time1")) > 0 Then
            Dim dt As DateTime = New DateTime(DateAndTime.Now.Year, _
                                              DateAndTime.Now.Month, _
                                              DateAndTime.Now.Day, _
                                              CInt(Val(xFilter.Value("!Time1"))), _
                                              0, _
                                              0)
            Me.txtTime1.Text = dt.ToLocalTime.Hour
        End If
        If Len(xFilter.Value("!Time2")) > 0 Then
            Dim dt As DateTime = New DateTime(DateAndTime.Now.Year, _
                                              DateAndTime.Now.Month, _
                                              DateAndTime.Now.Day, _
                                              CInt(Val(xFilter.Value("!Time2"))), _
                                              0, _
                                              0)
            Me.txtTime2.Text = dt.ToLocalTime.Hour
        End If

        Me.txtDur1.Text = xFilter.Value("!Duration1")
        Me.txtDur2.Text = xFilter.Value("!Duration2")

        ' When no stored id matched an item, or none was stored, the first item, "No filter", is
        ' selected.
        If cmbDay.SelectedIndex = -1 Then cmbDay.SelectedIndex = 0
        If cmbDirection.SelectedIndex = -1 Then cmbDirection.SelectedIndex = 0
        If cmbAnswered.SelectedIndex = -1 Then cmbAnswered.SelectedIndex = 0
        If cmbExternal.SelectedIndex = -1 Then cmbExternal.SelectedIndex = 0

        If gTranslate IsNot Nothing Then Me.RightToLeft = gTranslate.RightToLeft
        If gTranslate IsNot Nothing Then MyBase.RightToLeftLayout = gTranslate.RightToLeft
        ' The duration unit label is the last character of the translated "hms" text. Label9
        ' copies it, and OK_Click appends it after each duration in the summary.
        Me.Label8.Text = Microsoft.VisualBasic.Right(QT("hms"), 1)
        Me.Label9.Text = Me.Label8.Text


        ' ShowDialog blocks until OK or Cancel closes the form, so m_Result is read only after
        ' OK_Click has had its chance to replace it.
        Me.ShowDialog()  'modal
        Return m_Result

        Exit Function
Failed:
        Common.DealError(Err.Description & "  @  frmCallFilter.ConfigureFilter")
        Resume Next
    End Function

    Private Sub OK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OK.Click
        On Error GoTo failed

        Dim sFilterText As String

        Dim xResult As New dbPacket("Result")
        Dim xFilter As New dbPacket("Filter")
        Dim xp As dbPacket
        Dim dt As DateTime
        sFilterText = ""

        ' The day ids are 0 (Sunday) to 6, then 7 for weekdays and 8 for weekends. DatePart(dw) counts
        ' Sunday as 1 under the default first day of the week, so it is lowered by one to match.
        If cmbDay.SelectedIndex > 0 Then sFilterText &= ", " & cmbDay.Text
        ' Every combo's first item has an empty id, so "No filter" writes an empty value and adds
        ' no Expression attribute.
        xFilter.Value("Day") = cmbDay.SelectedItem.id
        If Len(cmbDay.SelectedItem.id) > 0 Then
            xFilter.SubPacket("Day").Attribute("Expression") = IIf(Val(cmbDay.SelectedItem.id) < 7, "DatePart(dw,CallHistory.Start)-1", "CASE WHEN DatePart(dw,CallHistory.Start) IN (1,7) THEN 8 ELSE 7 END")
        End If
        If cmbDirection.SelectedIndex = -1 Then cmbDirection.SelectedIndex = 0
        If cmbDirection.SelectedIndex > 0 Then sFilterText &= ", " & cmbDirection.Text
        xFilter.Value("CallHistory.Direction") = cmbDirection.SelectedItem.id
        If cmbAnswered.SelectedIndex > 0 Then sFilterText &= ", " & cmbAnswered.Text
        xFilter.Value("CallHistory.Missed") = cmbAnswered.SelectedItem.id
        If cmbExternal.SelectedIndex > 0 Then sFilterText &= ", " & cmbExternal.Text
        xFilter.Value("CallHistory.External") = cmbExternal.SelectedItem.id

        ' With the expression isnull(CallHistory.External,0), rows whose External column is NULL
        ' match the "Internal calls" id 0.
        If Len(cmbExternal.SelectedItem.id) > 0 Then
            xFilter.SubPacket("CallHistory.External").Attribute("Expression", True) = "isnull(CallHistory.External,0)"
        End If

        ' The summary shows whole hours inclusively. From 9 gives ">=9:00" and To 17 gives
        ' "<=17:59", matching the GE/LE comparisons on the hour part of CallHistory.Start.
        If Len(txtTime1.Text) > 0 Then
            sFilterText &= ", >=" & txtTime1.Text & ":00"
            xp = New dbPacket("Time")
            xp.Attribute("Expression") = "DatePart(hh,CallHistory.Start)"
            xp.Attribute("Operator") = "GE"
            ' The typed hour is taken as local time for today and converted to a UTC hour, the
            ' reverse of ConfigureFilter; with a UTC+2 offset, 9 is stored as 7. Val reads a
            ' leading number and gives 0 for non-numeric text. An hour outside 0 to 23 makes the
            ' DateTime constructor fail, sending control to Failed.
            dt = New DateTime(DateAndTime.Now.Year, _
                              DateAndTime.Now.Month, _
                              DateAndTime.Now.Day, _
                              CInt(Val(txtTime1.Text)), _
                              0, _
                              0)
            xp.InnerText = dt.ToUniversalTime.Hour
            xp.Attribute("id") = "Time1"
            xFilter.Append(xp)
        End If

        If Len(txtTime2.Text) > 0 Then
            sFilterText &= ", <=" & txtTime2.Text & ":59"
            xp = New dbPacket("Time")
            xp.Attribute("Expression") = "DatePart(hh,CallHistory.Start)"
            xp.Attribute("Operator") = "LE"
            dt = New DateTime(DateAndTime.Now.Year, _
                              DateAndTime.Now.Month, _
                              DateAndTime.Now.Day, _
                              CInt(Val(txtTime2.Text)), _
                              0, _
                              0)
            xp.InnerText = dt.ToUniversalTime.Hour
            xp.Attribute("id") = "Time2"
            xFilter.Append(xp)
        End If

        If Len(txtDur1.Text) > 0 Then
            sFilterText &= ", " & ">=" & txtDur1.Text & Me.Label9.Text
            xp = New dbPacket("Duration")
            xp.Attribute("Expression") = "CallHistory.DurationTotal"
            xp.Attribute("Operator") = "GE"
            ' The packet gets the trimmed duration, while the summary keeps the text as typed.
            xp.InnerText = Trim(txtDur1.Text)
            xp.Attribute("id") = "Duration1"
            xFilter.Append(xp)
        End If
        If Len(txtDur2.Text) > 0 Then
            sFilterText &= ", " & "<=" & txtDur2.Text & Me.Label9.Text
            xp = New dbPacket("Duration")
            xp.Attribute("Expression") = "CallHistory.DurationTotal"
            xp.Attribute("Operator") = "LE"
            xp.InnerText = Trim(txtDur2.Text)
            xp.Attribute("id") = "Duration2"
            xFilter.Append(xp)
        End If

        xResult.SubPacket("Filter") = xFilter
        If Len(sFilterText) > 0 Then
            ' Mid from position 3 drops the leading ", " of the first part; for example ", Monday,
            ' Inbound" becomes "Monday, Inbound".
            xResult.Value("FilterText") = Mid(sFilterText, 3)
        Else
            xResult.Value("FilterText") = QT("(None)")
        End If

        m_Result = New dbResult("SUCCESS", xResult)

        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()

Exit Sub
' On error the dialog stays open and m_Result keeps its previous value, because the Close call is
' skipped.
Failed:
    Common.DealError(Err.Description & "  @  frmCallFilter.OK_Click")
    Exit Sub

    End Sub

    Private Sub Cancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Cancel.Click
        On Error GoTo failed

        ' Cancel leaves m_Result untouched, so the caller gets the FAILURE/ABORTED result.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()

Exit Sub
Failed:
    Common.DealError(Err.Description & "  @  frmCallFilter.Cancel_Click")
    Resume Next

    End Sub

    Private Sub Init()
        On Error GoTo failed
        Dim co As dbPacket
        ' Each entry is "id,text", and entries are separated by semicolons. The id is what
        ' OK_Click stores in the filter, and the text is translated through QT. The day ids 0 to 8
        ' feed the DatePart expressions built in OK_Click.
        Dim src() As String = ",No filter;0,Sunday;1,Monday;2,Tuesday;3,Wednesday;4,Thursday;5,Friday;6,Saturday;7,Weekdays;8,Weekends".Split(";")
        Dim field As String
        Dim fx() As String
        Me.cmbDay.Items.Clear()
        For Each field In src
            fx = field.Split(",")
            co = New dbPacket("Item")
            co.Value("Id") = fx(0)
            co.Value("Text") = QT(fx(1))
            co.ToStringName = "Text"
            cmbDay.Items.Add(co)
        Next
        Me.cmbDirection.Items.Clear()
        src = ",No filter;I,Inbound;O,Outbound".Split(";")
        For Each field In src
            fx = field.Split(",")
            co = New dbPacket("Item")
            co.Value("Id") = fx(0)
            co.Value("Text") = QT(fx(1))
            co.ToStringName = "Text"
            cmbDirection.Items.Add(co)
        Next
        Me.cmbAnswered.Items.Clear()
        src = ",No filter;0,Answered;1,Not answered".Split(";")
        For Each field In src
            fx = field.Split(",")
            co = New dbPacket("Item")
            co.Value("Id") = fx(0)
            co.Value("Text") = QT(fx(1))
            co.ToStringName = "Text"
            cmbAnswered.Items.Add(co)
        Next
        Me.cmbExternal.Items.Clear()
        src = ",No filter;1,External calls;0,Internal calls".Split(";")
        For Each field In src
            fx = field.Split(",")
            co = New dbPacket("Item")
            co.Value("Id") = fx(0)
            co.Value("Text") = QT(fx(1))
            co.ToStringName = "Text"
            cmbExternal.Items.Add(co)
        Next
    Exit Sub
Failed:
        Common.DealError(Err.Description & "  @  frmCallFilter.Init")
        Resume Next
    End Sub

    Private Sub frmCallFilter_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        On Error GoTo Failed

        ShowHelp(Me, 0)
    Exit Sub
Failed:
        Common.DealError(Err.Description & "  @  frmCallFilter.Load5")
        Resume Next
    End Sub
End Class
