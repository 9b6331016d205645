Imports UCClient

''' <summary>
''' The dialing set-up assistant: which dialing helpers to switch on (clipboard, web links,
''' TAPI, applications) and, for application dialing, the rule of one application text box.
''' Its result holds Modify\(ClipboardOn, InternetOn, TapiOn, ApplicationOn) and the rules to
''' add under Add.
''' </summary>
Public Class frmDialDetect
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Stays as FAILURE/ABORTED unless OK is clicked. AttemptConfigure returns this default on
    ''' Cancel, when the dialog is closed, in -silent mode and after an error.
    ''' </summary>
    Private m_Result As dbResult = New dbResult("FAILURE", "ABORTED")
    ''' <summary>
    ''' Maps each switch key, such as "TapiOn", to its check box. AttemptConfigure fills the boxes
    ''' through it, OK_Click reads them back and btnRule_Click ticks "ApplicationOn".
    ''' </summary>
    Private m_Switches As New Dictionary(Of String, CheckBox)
    Private WithEvents btnRule As New Button
    Private WithEvents OK As New Button
    Private WithEvents Cancel As New Button
    ''' <summary>
    ''' Holds the last rule accepted in frmDialRec, so reopening the editor shows it again. It stays
    ''' Nothing until a rule is accepted.
    ''' </summary>
    Private m_Rule As dbPacket = Nothing

    Public Sub New()
        Dim y As Integer = 12
        ' Each entry is "key=caption". The text before "=" becomes the dictionary key and the text
        ' after it becomes the caption. Boxes are spaced 26 px apart from y = 12, so after four of
        ' them y is 116 for the rule button.
        For Each sSwitch As String In New String() {"ClipboardOn=Dial numbers copied to the clipboard", "InternetOn=Dial telephone links in web pages", "TapiOn=Dial from TAPI programs", "ApplicationOn=Dial from application text boxes"}
            Dim chk As New CheckBox
            chk.Text = QT(Mid(sSwitch, InStr(sSwitch, "=") + 1))
            chk.SetBounds(12, y, 340, 22)
            Controls.Add(chk)
            m_Switches.Add(Strings.Left(sSwitch, InStr(sSwitch, "=") - 1), chk)
            y += 26
        Next
        btnRule.Text = QT("Application text box") & "..."
        btnRule.SetBounds(30, y, 200, 26)
        Controls.Add(btnRule)
        OK.Text = QT("OK")
        OK.SetBounds(170, y + 40, 88, 26)
        Cancel.Text = QT("Cancel")
        Cancel.SetBounds(264, y + 40, 88, 26)
        Controls.Add(OK)
        Controls.Add(Cancel)
        AcceptButton = OK
        CancelButton = Cancel
        FormBorderStyle = FormBorderStyle.FixedDialog
        MinimizeBox = False
        MaximizeBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        ' With y = 116, OK and Cancel sit at 156 and the client area is 194 px high.
        ClientSize = New Size(366, y + 78)
    End Sub

    Public Function AttemptConfigure(ByVal sCaption As String, ByVal xConfig As dbPacket) As dbResult
        On Error GoTo ErrorHandler

        If xConfig Is Nothing Then xConfig = New dbPacket
        Text = IIf(Len(sCaption) > 0, sCaption, QT("Dialing"))
        For Each sKey As String In m_Switches.Keys
            ' A key missing from the config reads as "0", so its box starts unticked.
            m_Switches(sKey).Checked = IsTrue(xConfig.Value(sKey, "0"))
        Next
        ' Command() is searched case-insensitively. With "-silent" present the form is never
        ' shown, and the default failure result comes back.
        If InStr(Command(), "-silent", CompareMethod.Text) = 0 Then ShowDialog(Owner)
        Return m_Result

ErrorHandler:
        DealError(Err.Description & "  @  frmDialDetect.AttemptConfigure")
        Return m_Result
    End Function

    Private Sub btnRule_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnRule.Click
        Dim oForm As New frmDialRec
        oForm.Owner = Me
        Dim oResult As dbResult = oForm.AttemptConfigureDial(QT("Add"), m_Rule)
        ' A cancelled rule edit leaves both m_Rule and the check boxes unchanged.
        If oResult.Success Then
            m_Rule = oResult.Packet
            ' Accepting a rule also turns on application dialing.
            m_Switches("ApplicationOn").Checked = True
        End If
    End Sub

    Private Sub OK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OK.Click
        Dim xResult As New dbPacket("Dialing")
        For Each sKey As String In m_Switches.Keys
            ' Each switch is written as "1" or "0" under "Modify\". For example, a ticked TapiOn
            ' gives "Modify\TapiOn" = "1".
            xResult.Value("Modify\" & sKey) = IIf(m_Switches(sKey).Checked, "1", "0")
        Next
        Dim xAdd As dbPacket = xResult.SubPacket("Add", True)
        ' The Add section gets at most one rule, cloned with the name "Textbox1". If no rule was
        ' accepted in this session, nothing is appended.
        If Not m_Rule Is Nothing Then xAdd.Append(m_Rule.Clone("Textbox1"))
        ' m_Result is set before the dialog closes, so AttemptConfigure returns it once ShowDialog
        ' returns.
        m_Result = New dbResult("SUCCESS", xResult)
        DialogResult = Windows.Forms.DialogResult.OK
        Close()
    End Sub

    Private Sub Cancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Cancel.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
        Close()
    End Sub
End Class
