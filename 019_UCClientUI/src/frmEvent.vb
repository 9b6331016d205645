' Edits one event configuration in a modal dialog. AttemptConfigure fills three combo boxes with
' dbPacket items, restores the entries named in the incoming packet, and then blocks in ShowDialog
' until the form closes. OK_Click builds a "Configuration" packet from the selections and text
' boxes and stores it in m_Result, which AttemptConfigure returns. Cancel, or closing the window,
' leaves the default failure result. cmbEvent_SelectedIndexChanged treats the last event entry as
' the custom one: it shows that entry's text field and disables the direction and external
' filters. Each handler reports errors through DealError and resumes at the next statement.
Option Explicit On 

Imports UCClient
Friend Class frmEvent

    ''' <summary>
    ''' This default result is returned when the dialog closes without OK, because only OK_Click
    ''' replaces it.
    ''' </summary>
    Private m_Result As dbResult = New dbResult("FAILURE", "ABORTED")


    Public Function AttemptConfigure(ByVal sCaption As String, ByVal xConfig As dbPacket) As dbResult
        ' On an error, control goes to L0, which logs through DealError and resumes after the
        ' failing statement, so one failed step does not stop the rest of the setup.
        On Error GoTo L0
        GoTo L1
L0:
        DealError(Err.Description & "  @  frmEvent.AttemptConfigure")
        Resume Next
L1:
        Translate(Me)
        ' Each call state becomes an entry whose Id is the raw name and whose Text is translated
        ' by QT. ToStringName makes the combo display the Text field.
        Dim xCall() As String = "Ringing;Connected;Completed;Missed".Split(";")
        Dim xDirection() As String
        Dim xExternal() As String
        Dim xEvent As dbPacket
        Dim sName As String
        Dim sDirection As String
        Dim sExternal As String
        For Each sName In xCall
            xEvent = New dbPacket("Event")
            xEvent.Value("Id", Nothing) = sName
            xEvent.Value("Category", Nothing) = "Call"
            xEvent.Value("Text", Nothing) = QT("Call", False, "", "") & ": " & QT(sName, False, "", "")
            xEvent.ToStringName = "Text"
            cmbEvent.Items.Add(xEvent)
        Next sName

        ' The custom button entry is added last. cmbEvent_SelectedIndexChanged identifies it by
        ' being the final item, so anything added after it would break that check.
        xEvent = New dbPacket("Event")
        xEvent.Value("Id", Nothing) = "Button"
        xEvent.Value("Category", Nothing) = "Custom"
        xEvent.Value("Text", Nothing) = QT("Custom", False, "", "") & ": " & QT("Button", False, "", "")
        xEvent.ToStringName = "Text"
        cmbEvent.Items.Add(xEvent)

        cmbEvent.SelectedIndex = 0

        ' Each pair is "Id,Label". The All entry has an empty Id, since ",All" splits into "" and
        ' "All".
        For Each sDirection In ",All;I,In;O,Out".Split(";")
            xDirection = sDirection.Split(",")
            xEvent = New dbPacket("Direction")
            xEvent.Value("Id", Nothing) = xDirection(0)
            xEvent.Value("Text", Nothing) = QT(xDirection(1), False, "", "")
            xEvent.ToStringName = "Text"
            cmbDirection.Items.Add(xEvent)
        Next sDirection
        cmbDirection.SelectedIndex = 0

        For Each sExternal In ",All;0,Internal;1,External".Split(";")
            xExternal = sExternal.Split(",")
            xEvent = New dbPacket("External")
            xEvent.Value("Id", Nothing) = xExternal(0)
            xEvent.Value("Text", Nothing) = QT(xExternal(1), False, "", "")
            xEvent.ToStringName = "Text"
            cmbExternal.Items.Add(xEvent)
        Next sExternal
        cmbExternal.SelectedIndex = 0

        If Len(sCaption) = 0 Then
            sCaption = QT("Event", False, "", "")
        End If
        Me.Text = sCaption

        SetComboId(cmbEvent, xConfig.Value("Id", Nothing))
        SetComboId(cmbDirection, xConfig.Value("Direction", Nothing))
        SetComboId(cmbExternal, xConfig.Value("External", Nothing))

        ' If restoring left a combo with no selection, it falls back to its first entry.
        If cmbEvent.SelectedIndex = -1 Then cmbEvent.SelectedIndex = 0
        If cmbDirection.SelectedIndex = -1 Then cmbDirection.SelectedIndex = 0
        If cmbExternal.SelectedIndex = -1 Then cmbExternal.SelectedIndex = 0

        txtText.Text = xConfig.Value("Text", Nothing)
        txtExe.Text = xConfig.Value("Application", Nothing)
        txtParams.Text = xConfig.Value("Parameters", Nothing)

        If Not gTranslate Is Nothing Then Me.RightToLeft = gTranslate.RightToLeft
        If Not gTranslate Is Nothing Then Me.RightToLeftLayout = gTranslate.RightToLeft
        ' This call blocks until OK or Cancel closes the form, so m_Result is read only afterward.
        Me.ShowDialog()

        Return m_Result

    End Function

    Private Sub OK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OK.Click
        On Error GoTo L0
        GoTo L1
L0:
        DealError(Err.Description & "  @  frmEvent.OK_Click")
        Resume Next
L1:
        Dim xEvent As New dbPacket("Configuration")
        If cmbEvent.SelectedIndex = -1 Then cmbEvent.SelectedIndex = 0
        ' A disabled combo is forced to its first entry, so a custom event always saves the empty
        ' All Id rather than a stale selection.
        If cmbDirection.SelectedIndex = -1 Or Not cmbDirection.Enabled Then cmbDirection.SelectedIndex = 0
        If cmbExternal.SelectedIndex = -1 Or Not cmbExternal.Enabled Then cmbExternal.SelectedIndex = 0

        ' SelectedItem is typed Object, so Id and the ("Category") lookup below are bound late, at
        ' run time.
        xEvent.Value("Id", Nothing) = cmbEvent.SelectedItem.Id
        xEvent.Value("Direction", Nothing) = cmbDirection.SelectedItem.Id
        xEvent.Value("External", Nothing) = cmbExternal.SelectedItem.Id

        xEvent.Value("Category", Nothing) = cmbEvent.SelectedItem("Category")
        xEvent.Value("Text", Nothing) = txtText.Text
        xEvent.Value("Application", Nothing) = txtExe.Text
        xEvent.Value("Parameters", Nothing) = txtParams.Text

        ' This is the only place a success result is produced.
        m_Result = New dbResult("SUCCESS", xEvent)
        Me.DialogResult = Windows.Forms.DialogResult.OK

        Me.Close()
    End Sub

    Private Sub Cancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Cancel.Click
        On Error GoTo L0
        GoTo L1
L0:
        DealError(Err.Description & "  @  frmEvent.Cancel_Click")
        Resume Next
L1:
        ' m_Result is left at its default failure value.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub btnExe_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnExe.Click
        On Error GoTo L0
        GoTo L1
L0:
        DealError(Err.Description & "  @  frmEvent.Load")
        Resume Next
L1:

        ' The picker starts from the current path in txtExe. Cancelling it leaves txtExe
        ' unchanged.
        Dim sIpInfo As New OpenFileDialog
        sIpInfo.CheckFileExists = True
        sIpInfo.DefaultExt = "Exe"
        sIpInfo.DereferenceLinks = True
        sIpInfo.FileName = txtExe.Text
        sIpInfo.Filter = QT("Executable files", False, "", "") & " (*.exe)|*.exe|" & QT("All files", False, "", "") & " (*.*)|*.*"
        sIpInfo.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles)
        sIpInfo.Multiselect = False

        If sIpInfo.ShowDialog <> Windows.Forms.DialogResult.OK Then Exit Sub

        txtExe.Text = sIpInfo.FileName
    End Sub

    Private Sub cmbEvent_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEvent.SelectedIndexChanged
        On Error GoTo L0
        GoTo L1
L0:
        DealError(Err.Description & "  @  frmEvent.cmbEvent_SelectedIndexChanged")
        Resume Next
L1:
        ' Selecting the last entry, the custom button, shows the text field and disables both
        ' filters. OK_Click then resets both filters to All.
        lText.Visible = cmbEvent.SelectedIndex = cmbEvent.Items.Count - 1
        txtText.Visible = cmbEvent.SelectedIndex = cmbEvent.Items.Count - 1

        cmbDirection.Enabled = cmbEvent.SelectedIndex <> cmbEvent.Items.Count - 1
        cmbExternal.Enabled = cmbEvent.SelectedIndex <> cmbEvent.Items.Count - 1
    End Sub

    Private Sub frmEvent_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error GoTo L0
        GoTo L1
L0:
        DealError(Err.Description & "  @  frmEvent.Load")
        Resume Next
L1:

        ShowHelp(Me, 0)
    End Sub

End Class
