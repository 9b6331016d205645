Imports UCClient

Partial Public Class frmConfig
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The Id of the packet selected in a combo box, "" when none is.
    ''' </summary>
    Private Function GetComboId(ByVal cmb As ComboBox) As String
        If cmb.SelectedItem Is Nothing Then Return ""
        Return CType(cmb.SelectedItem, dbPacket).Id
    End Function

    ''' <summary>
    ''' The row helpers: each row keeps its rule packet in Tag (which the Get...Boxes functions
    ''' save) and shows its values in the cells after the picture.
    ''' </summary>
    Private Sub SetDialRow(ByVal iRow As Integer, ByVal xRule As dbPacket)
        SetGridRow(grdDialing.Rows(iRow), xRule, xRule.Value("Type", ""), xRule.Value("Application", ""), xRule.Value("Form", ""), xRule.Value("Textbox", ""))
    End Sub

    Private Sub SetRecRow(ByVal iRow As Integer, ByVal xRule As dbPacket)
        SetGridRow(grdRecording.Rows(iRow), xRule, xRule.Value("Type", ""), xRule.Value("Application", ""), xRule.Value("Form", ""))
    End Sub

    Private Sub SetEventRow(ByVal iRow As Integer, ByVal xEvent As dbPacket)
        ' The conditions as frmEvent offers them: direction I (In) or O (Out), External 0 or 1.
        Dim sCondition As String = ""
        Select Case UCase(xEvent.Value("Direction", ""))
            Case "I" : sCondition = QT("In")
            Case "O" : sCondition = QT("Out")
        End Select
        Select Case xEvent.Value("External", "")
            Case "0" : sCondition = Trim(sCondition & " " & QT("Internal"))
            Case "1" : sCondition = Trim(sCondition & " " & QT("External"))
        End Select
        ' The event as frmEvent lists it ("Call: Ringing"); a button shows its label.
        Dim sEvent As String = xEvent.Value("Text", "")
        If Len(sEvent) = 0 Then sEvent = QT(xEvent.Value("Category", "Call")) & ": " & QT(xEvent.Value("Id", ""))
        SetGridRow(grdEvents.Rows(iRow), xEvent, sEvent, sCondition, xEvent.Value("Application", ""), xEvent.Value("Parameters", ""))
    End Sub

    Private Sub SetSocRow(ByVal iRow As Integer, ByVal xDevice As dbPacket)
        SetGridRow(grdSocial.Rows(iRow), xDevice, xDevice.Value("Caption", xDevice.Value("Name", "")), xDevice.Value("ShortName", ""), xDevice.Value("User", ""))
    End Sub

    Private Sub SetGridRow(ByVal Row As DataGridViewRow, ByVal xTag As dbPacket, ByVal ParamArray sValues() As String)
        Row.Tag = xTag
        For i As Integer = 0 To sValues.Length - 1
            If i + 1 < Row.Cells.Count Then Row.Cells(i + 1).Value = sValues(i)
        Next
    End Sub

    ''' <summary>
    ''' The Events page: add or edit a rule with frmEvent, delete it, and import or export the
    ''' rules as a settings file.
    ''' </summary>
    Private Sub setEvent_Click(ByVal sender As Object, ByVal e As EventArgs) Handles setEventAdd.Click, setEventEdit.Click, setEventDelete.Click, setEventImport.Click, setEventExport.Click
        On Error GoTo ErrorHandler

        Dim oResult As dbResult
        Select Case UCase(sender.name)
            Case "SETEVENTADD"
                oResult = New frmEvent().AttemptConfigure(QT("Add"), New dbPacket)
                If oResult.Success Then SetEventRow(grdEvents.Rows.Add(Resources.resBlank), oResult.Packet)

            Case "SETEVENTEDIT"
                oResult = New frmEvent().AttemptConfigure(QT("Edit"), grdEvents.SelectedRows(0).Tag)
                If oResult.Success Then SetEventRow(grdEvents.SelectedRows(0).Index, oResult.Packet)

            Case "SETEVENTDELETE"
                grdEvents.Rows.Remove(grdEvents.SelectedRows(0))
                grdEvents_SelectionChanged(Nothing, Nothing)

            Case "SETEVENTIMPORT"
                For Each xEvent As dbPacket In ImportRules("events.settings")
                    SetEventRow(grdEvents.Rows.Add(Resources.resBlank), xEvent)
                Next

            Case "SETEVENTEXPORT"
                ExportRules("events.settings", GetEventBoxes())
        End Select
        Exit Sub

ErrorHandler:
        DealError(Err.Description & "  @  frmConfig.setEvent_Click")
        Resume Next
    End Sub

    ''' <summary>
    ''' The Recording page: the applications in which recording pauses, edited with frmDialRec.
    ''' </summary>
    Private Sub setRec_Click(ByVal sender As Object, ByVal e As EventArgs) Handles setRecAdd.Click, setRecEdit.Click, setRecDelete.Click, setRecImport.Click, setRecExport.Click
        On Error GoTo ErrorHandler

        Dim oResult As dbResult
        Select Case UCase(sender.name)
            Case "SETRECADD"
                oResult = New frmDialRec().AttemptConfigureDial(QT("Add"), New dbPacket("Application"))
                If oResult.Success Then SetRecRow(grdRecording.Rows.Add(Resources.resBlank), oResult.Packet)

            Case "SETRECEDIT"
                oResult = New frmDialRec().AttemptConfigureDial(QT("Edit"), grdRecording.SelectedRows(0).Tag)
                If oResult.Success Then SetRecRow(grdRecording.SelectedRows(0).Index, oResult.Packet)

            Case "SETRECDELETE"
                grdRecording.Rows.Remove(grdRecording.SelectedRows(0))
                grdRecording_SelectionChanged(Nothing, Nothing)

            Case "SETRECIMPORT"
                For Each xRule As dbPacket In ImportRules("recording.settings")
                    SetRecRow(grdRecording.Rows.Add(Resources.resBlank), xRule)
                Next

            Case "SETRECEXPORT"
                ExportRules("recording.settings", GetRecordingBoxes())
        End Select
        Exit Sub

ErrorHandler:
        DealError(Err.Description & "  @  frmConfig.setRec_Click")
        Resume Next
    End Sub

    ''' <summary>
    ''' The application list only applies while recording pauses in it.
    ''' </summary>
    Private Sub setRecMute_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles setRecMute.CheckedChanged
        grdRecording.Enabled = setRecMute.Checked
        setRecAdd.Enabled = setRecMute.Checked
        setRecImport.Enabled = setRecMute.Checked
        If Not setRecMute.Checked Then
            setRecEdit.Enabled = False
            setRecDelete.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' The rules of a settings file (one sub-packet each, as ExportRules writes them); none when
    ''' the user cancels or the file is not a settings file.
    ''' </summary>
    Private Function ImportRules(ByVal sFile As String) As List(Of dbPacket)
        Dim lst As New List(Of dbPacket)
        dlgImport.FileName = sFile
        dlgImport.Filter = QT("Settings file") & "|*.settings"
        dlgImport.Title = QT("Import settings")
        If dlgImport.ShowDialog <> Windows.Forms.DialogResult.OK Then Return lst
        Dim xFile As dbPacket = UCDatabase.StringToPacket(My.Computer.FileSystem.ReadAllText(dlgImport.FileName))
        If xFile Is Nothing OrElse Not xFile.Valid Then Return lst
        For Each xRule As dbPacket In xFile.SubPackets
            lst.Add(xRule)
        Next
        Return lst
    End Function

    Private Sub ExportRules(ByVal sFile As String, ByVal xRules As dbPacket)
        dlgExport.FileName = sFile
        dlgExport.Filter = QT("Settings file") & "|*.settings"
        dlgExport.Title = QT("Export settings")
        If dlgExport.ShowDialog <> Windows.Forms.DialogResult.OK Then Exit Sub
        xRules.Rename("Settings")
        My.Computer.FileSystem.WriteAllText(dlgExport.FileName, xRules.OuterXml, False)
    End Sub
End Class
