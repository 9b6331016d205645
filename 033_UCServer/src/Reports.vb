' Reads the report catalog from the OLE DB database file Reports.lib in gCurrPath and returns it
' as dbPacket responses. InitReports opens the shared connection gRepConn, closing any earlier one
' first. Both query functions call it, then return FAILURE/NOTAVAILABLE if the connection is not
' open. GetReportDefinitions nests Tabs, Sections and Reports, each ordered by [Order].
' GetReportDefinition loads one report's Settings XML and adds fields from its row.
Imports System.Data.OleDb

Module Reports
    ''' <summary>
    ''' One connection shared by both query functions; it is replaced on every InitReports call.
    ''' </summary>
    Public gRepConn As OleDbConnection
    Public Sub InitReports()
        ' The GoTo skips over the handler. On an error the handler logs the message with its
        ' location and Resume Next continues at the statement after the failing one, so the method
        ' carries on.
        On Error GoTo derror
        GoTo Continue1
derror:
        DealErrorSvr(Err.Description & " @ basReport.InitReports")
        Resume Next
Continue1:

        ' The earlier connection is closed before the field is replaced, so each call ends up with
        ' a single freshly opened connection.
        If gRepConn IsNot Nothing Then gRepConn.Close()
        gRepConn = New OleDbConnection
        If gRepConn Is Nothing Then Exit Sub

        ' The Jet 4.0 provider exists only for 32-bit processes, so a 64-bit process uses the ACE
        ' 12.0 provider on the same file.
        If Environment.Is64BitProcess() Then
            gRepConn.ConnectionString = "Provider=Microsoft.Ace.OLEDB.12.0;Data source=" & gCurrPath & "Reports.lib"
        Else
            gRepConn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data source=" & gCurrPath & "Reports.lib"
        End If
        ' If Open fails, the handler logs it and execution resumes. Callers then see a state other
        ' than Open and answer NOTAVAILABLE.
        gRepConn.Open()

    End Sub

    Public Function GetReportDefinitions(ByVal Msg As QueueMessage) As Response
        On Error GoTo derror
        GoTo Continue1
derror:
        DealErrorSvr(Err.Description & "  @  GetReportDefinitions")
        Resume Next
Continue1:

        InitReports()
        Dim gCmd As OleDbCommand
        Dim Rp As OleDbDataReader
        Dim Rs As OleDbDataReader
        Dim Rr As OleDbDataReader
        Dim Results As New dbPacket
        Dim Tabs As New dbPacket("Tabs")
        Dim Section As New dbPacket("Section")
        Dim Report As dbPacket
        Dim Tab As dbPacket

        If gRepConn.State <> Data.ConnectionState.Open Then
            Return New Response("FAILURE", "NOTAVAILABLE")
        End If

        ' Order is a reserved SQL word, so the column is bracketed.
        gCmd = New OleDbCommand("SELECT Id,Title from Tabs order by [Order]", gRepConn)
        Rp = gCmd.ExecuteReader
        If Rp Is Nothing Then Return New Response("FAILURE", "DATAERROR")
        Do While Rp.Read
            Tab = New dbPacket("Tab")
            Tab.Attribute("Id") = Rp("Id") & ""
            Tab.Attribute("Title") = Rp("Title") & ""
            ' OLE DB binds ? placeholders by position, so the "@TabId" name is only a label.
            gCmd = New OleDbCommand("SELECT Id,Picture,Title from Sections where TabId=? order by [Order]", gRepConn)
            gCmd.Parameters.AddWithValue("@TabId", Rp("Id") & "")
            ' This reader is opened on the same connection while the outer Tabs reader is still
            ' open.
            Rs = gCmd.ExecuteReader
            Do While Rs.Read
                ' A new Section packet is made for each row, so the one built at declaration is
                ' never appended.
                Section = New dbPacket("Section")
                Section.Attribute("Id") = Rs("Id") & ""
                Section.Attribute("Picture") = Rs("Picture") & ""
                Section.Attribute("Title") = Rs("Title") & ""
                gCmd = New OleDbCommand("SELECT Id,Picture,Title from Reports where SectionId=? order by [Order]", gRepConn)
                gCmd.Parameters.AddWithValue("@SectionId", Rs("Id") & "")
                Rr = gCmd.ExecuteReader
                Do While Rr.Read
                    Report = New dbPacket("Report")
                    Report.Attribute("Id") = Rr("Id") & ""
                    Report.Attribute("Picture") = Rr("Picture") & ""
                    Report.Attribute("Title") = Rr("Title") & ""
                    Section.Append(Report)
                Loop
                ' Each inner reader is closed before the outer reader moves to its next row.
                Rr.Close()
                Tab.Append(Section)
            Loop
            Rs.Close()
            Tabs.Append(Tab)
        Loop
        Rp.Close()
        ' The result nests Tabs > Tab > Section > Report, and each level carries Id and Title. For
        ' example, one tab holding two sections with three reports each gives 1 Tab, 2 Section and
        ' 6 Report packets.
        Results.Append(Tabs)
        Return New Response("SUCCESS", Results)
    End Function
    Public Function GetReportDefinition(ByVal Msg As QueueMessage) As Response
        On Error GoTo derror
        GoTo Continue1
derror:
        DealErrorSvr(Err.Description & "  @  GetReportDefinition")
        Resume Next
Continue1:

        InitReports()
        Dim gCmd As OleDbCommand
        Dim Rp As OleDbDataReader
        Dim Results As New dbPacket

        If gRepConn.State <> Data.ConnectionState.Open Then
            Return New Response("FAILURE", "NOTAVAILABLE")
        End If

        gCmd = New OleDbCommand("SELECT Reports.*,Sections.Title as SectionTitle from [Reports]  left outer join Sections on Sections.Id=Reports.SectionId where Reports.Id=?", gRepConn)
        ' The id is upper-cased. Appending "" turns a missing value into an empty string.
        gCmd.Parameters.AddWithValue("@ReportId", UCase(Msg.Packet.Value("ReportDefinitionId")) & "")
        Rp = gCmd.ExecuteReader
        ' No row for that id gives FAILURE/NOTAVAILABLE.
        If Not Rp.Read Then Return New Response("FAILURE", "NOTAVAILABLE")

        Dim Record As dbPacket
        Results = New dbPacket("Packet")
        ' The Settings column holds XML whose root becomes the record. Id, Title and SectionTitle
        ' from the row are then written onto it, replacing any values of the same name.
        Record = New dbPacket(StringToElement(Rp.Item("Settings") & ""))
        If Record Is Nothing Then Record = New dbPacket("ReportDefinition")
        Record.Value("Id") = Rp.Item("Id")
        Record.Value("Title") = Rp.Item("Title") & ""
        ' This is empty when the left outer join finds no section for the report.
        Record.Value("SectionTitle") = Rp.Item("SectionTitle") & ""
        Results.Append(Record)

        Return New Response("SUCCESS", Results)

    End Function

End Module
