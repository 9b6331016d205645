Imports UCClient

''' <summary>
''' Edits one application rule of the Dialing and Recording pages: the type (a Windows program
''' or a web page), the application or domain, the form or page and the text box.
''' </summary>
Public Class frmDialRec
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Replaced by a SUCCESS result only in OK_Click. Cancel, -silent and errors all return this
    ''' default.
    ''' </summary>
    Private m_Result As dbResult = New dbResult("FAILURE", "ABORTED")
    ''' <summary>
    ''' Holds the rule being edited. AttemptConfigureDial sets it and OK_Click clones it.
    ''' </summary>
    Private m_Rule As dbPacket
    Private cmbType As New ComboBox
    Private txtApplication As New TextBox
    Private txtForm As New TextBox
    Private txtTextbox As New TextBox
    Private WithEvents OK As New Button
    Private WithEvents Cancel As New Button

    Public Sub New()
        Dim y As Integer = 12
        ' Each pair is a caption and its control, laid out as rows 30 px apart from y = 12. After
        ' four rows y is 132, so the buttons sit at 140 and the client area is 176 px high. CType
        ' is needed because the control comes out of an Object array.
        For Each oField As Object() In New Object() {New Object() {"Type", cmbType}, New Object() {"Application/Domain", txtApplication}, New Object() {"Form/Page", txtForm}, New Object() {"Textbox", txtTextbox}}
            Dim lbl As New Label
            lbl.Text = QT(oField(0)) & ":"
            lbl.SetBounds(12, y + 3, 130, 20)
            CType(oField(1), Control).SetBounds(145, y, 220, 23)
            Controls.Add(lbl)
            Controls.Add(oField(1))
            y += 30
        Next
        cmbType.DropDownStyle = ComboBoxStyle.DropDownList
        ' The item order matters: index 0 is "Windows" and index 1 is "Web", as
        ' AttemptConfigureDial assumes when it sets SelectedIndex.
        cmbType.Items.AddRange(New Object() {"Windows", "Web"})
        OK.Text = QT("OK")
        OK.SetBounds(184, y + 8, 88, 26)
        Cancel.Text = QT("Cancel")
        Cancel.SetBounds(277, y + 8, 88, 26)
        Controls.Add(OK)
        Controls.Add(Cancel)
        AcceptButton = OK
        CancelButton = Cancel
        FormBorderStyle = FormBorderStyle.FixedDialog
        MinimizeBox = False
        MaximizeBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(380, y + 44)
    End Sub

    Public Function AttemptConfigureDial(ByVal sCaption As String, ByVal xRule As dbPacket) As dbResult
        On Error GoTo ErrorHandler

        ' With no rule given, editing starts from a new packet named "Application".
        m_Rule = IIf(xRule Is Nothing, New dbPacket("Application"), xRule)
        Text = IIf(Len(sCaption) > 0, sCaption, QT("Application"))
        ' Type is compared case-insensitively. Any value other than "WEB", including a missing
        ' one, selects Windows.
        cmbType.SelectedIndex = IIf(UCase(m_Rule.Value("Type", "Windows")) = "WEB", 1, 0)
        txtApplication.Text = m_Rule.Value("Application", "")
        txtForm.Text = m_Rule.Value("Form", "")
        txtTextbox.Text = m_Rule.Value("Textbox", "")
        ' In -silent mode the form is not shown and the default failure result is returned.
        If InStr(Command(), "-silent", CompareMethod.Text) = 0 Then ShowDialog(Owner)
        Return m_Result

ErrorHandler:
        DealError(Err.Description & "  @  frmDialRec.AttemptConfigureDial")
        Return m_Result
    End Function

    Private Sub OK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OK.Click
        ' The four fields are written to the packet returned by m_Rule.Clone(), and that packet,
        ' not m_Rule, becomes the result.
        Dim xRule As dbPacket = m_Rule.Clone()
        ' Because the list is a DropDownList, Text is always one of the two items.
        xRule.Value("Type") = cmbType.Text
        xRule.Value("Application") = txtApplication.Text
        xRule.Value("Form") = txtForm.Text
        xRule.Value("Textbox") = txtTextbox.Text
        m_Result = New dbResult("SUCCESS", xRule)
        DialogResult = Windows.Forms.DialogResult.OK
        Close()
    End Sub

    Private Sub Cancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Cancel.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
        Close()
    End Sub
End Class
