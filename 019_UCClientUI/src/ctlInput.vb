' A labelled input control that shows one value as a text box, read-only label, link label, combo
' box or multiline box, picked by the type string given to Initialize. Initialize should run
' first: it parses that string, stores m_Type and shows the matching child control, and the
' height, border colour and Value property all branch on m_Type afterwards. Focus and mouse
' handlers set two flags that ShowBorder combines into the back label's colour. Text edits and
' combo selections raise Changed, and clicking the link offers http targets to OpenUrl before
' falling back to Process.Start.
Imports Common
Imports UCClient
Public Class ctlInput
    Public Event OpenUrl(ByVal sWeb As String, ByRef bDone As Boolean)
    ''' <summary>
    ''' The two flags are independent, so the border stays highlighted while either one is true.
    ''' </summary>
    Private m_HasFocus As Boolean = False, m_HasMouse As Boolean = False
    Private m_Name As String = ""
    ''' <summary>
    ''' Stays TEXTBOX until Initialize replaces it.
    ''' </summary>
    Private m_Type As String = "TEXTBOX"
    Private m_LinkFont As System.Drawing.Font = Nothing
    Public Event Changed(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Property LabelText() As String
        Get
            Return Label1.Text
        End Get
        Set(ByVal value As String)
            Label1.Text = value
        End Set
    End Property
    Private Sub ctlInput_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Each handler uses this pattern: a runtime error jumps to L0, which reports it and
        ' resumes at the statement after the failing one, while GoTo L1 skips the handler on the
        ' normal path.
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & "  @  ctlInput.Resize") : Resume Next
L1:
        ' Any height set by the container is overridden: 100 for MULTILINE, 24 for every other
        ' type.
        Me.Height = IIf(m_Type = "MULTILINE", 100, 24)
    End Sub
    Private Sub txtName_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtValue.GotFocus
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & "  @  ctlInput.txtName_GotFocus") : Resume Next
L1:
        m_HasFocus = True
        ShowBorder()
    End Sub
    ''' <summary>
    ''' Also bound to the control's own LostFocus, so the flag clears when focus leaves the control
    ''' itself.
    ''' </summary>
    Private Sub txtName_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtValue.LostFocus, MyBase.LostFocus
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & "  @  ctlInput.txtName_LostFocus") : Resume Next
L1:
        m_HasFocus = False
        ShowBorder()
    End Sub
    Private Sub txtName_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtValue.MouseEnter
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & "  @  ctlInput.txtName_MouseEnter") : Resume Next
L1:
        m_HasMouse = True
        ShowBorder()
    End Sub
    Private Sub txtName_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtValue.MouseLeave, MyBase.MouseLeave
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & "  @  ctlInput.txtName_MouseLeave") : Resume Next
L1:
        m_HasMouse = False
        ShowBorder()
    End Sub
    Private Sub ShowBorder()
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & "  @  ctlInput.ShowBorder") : Resume Next
L1:
        ' Label types keep a white border whatever the focus and mouse flags say.
        If m_Type = "LABEL" Or m_Type = "LINKLABEL" Then
            BackLabel1.BackColor = Color.White
            Exit Sub
        End If

        If m_HasFocus Then
            BackLabel1.BackColor = Color.Gainsboro
            Exit Sub
        End If

        If m_HasMouse Then
            BackLabel1.BackColor = Color.Gainsboro
            Exit Sub
        End If
        BackLabel1.BackColor = Color.White
    End Sub
    Public Sub Initialize(ByVal sLabel As String, ByVal sType As String, ByVal sValue As String)
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & "  @  ctlInput.Initialize") : Resume Next
L1:
        ' Takes the text after the first colon, so "COMBO:A,B" gives s = "A,B" and type COMBO;
        ' with no colon, the appended ":" makes InStr return Len + 1, leaving s empty and the
        ' whole string as the type.
        Dim s As String = Mid(sType, InStr(sType & ":", ":") + 1)

        sType = UCase(Strings.Left(sType, InStr(sType & ":", ":") - 1))
        ' Uppercases the label without spaces or ampersands, so "&First Name" becomes "FIRSTNAME".
        m_Name = UCase(Replace(Replace(sLabel, " ", ""), "&", ""))
        ' The colon is appended only when the label is non-empty.
        LabelText = QT(sLabel, True, "", "") & IIf(Len(sLabel) > 0, ":", "")
        m_Type = sType

        Dim x As String, odb As dbPacket
        Select Case sType
            Case "TEXTBOX"
                txtValue.Text = sValue
            Case "LABEL"
                txtValue.Text = sValue
                txtValue.ReadOnly = True
                txtValue.BackColor = SystemColors.Window
            Case "LINKLABEL"
                lnkValue.Text = sValue
                txtValue.Visible = False
                lnkValue.Visible = True
            Case "COMBO"
                txtValue.Visible = False
                cmbValue.Visible = True
                cmbValue.Items.Clear()
                ' Each comma-separated entry becomes a dbPacket whose Id is the raw entry, shown
                ' through its Text field; sValue then selects the matching item.
                For Each x In s.Split(",")
                    odb = New dbPacket("Item", "Id=" & x)
                    odb.ToStringName = "Text"
                    odb("Text") = QT(x, False, "", "")
                    cmbValue.Items.Add(odb)
                Next
                Common.SetComboId(cmbValue, sValue)
            Case "MULTILINE"
                txtValue.Text = sValue
                txtValue.Multiline = True
                txtValue.AcceptsReturn = True
                BackLabel1.Height = 100
                BackLabel2.Height = 98
                txtValue.Height = 96
                ' m_Type is already MULTILINE here, so this call applies the 100-pixel height
                ' immediately.
                ctlInput_Resize(Nothing, Nothing)
        End Select
    End Sub
    ''' <summary>
    ''' Shared by text edits and combo selection changes, so Changed fires for either.
    ''' </summary>
    Private Sub txtValue_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtValue.TextChanged, cmbValue.SelectedIndexChanged
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & "  @  ctlInput.Initialize") : Resume Next
L1:
        RaiseEvent Changed(Me, e)
    End Sub
    Public ReadOnly Property Value() As String
        Get
            On Error GoTo L0 : GoTo L1
L0:         DealError(Err.Description & "  @  ctlInput.Initialize") : Resume Next
L1:
            Select Case m_Type
                Case "COMBO"

                    ' With no selection the value is an empty string.
                    If cmbValue.SelectedIndex = -1 Then
                        Return ""
                    End If

                    ' Returns the selected item's id, not its displayed text.
                    Dim sValue As String = cmbValue.SelectedItem.id
                    Return sValue
            End Select

            ' Every other type, LINKLABEL included, reads txtValue.Text.
            Return txtValue.Text
        End Get
    End Property
    Private Sub lnkValue_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkValue.Click
        Dim bDone As Boolean
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & "  @  ctlInput.lnkValue_Click") : Resume Next
L1:
        ' The link target comes from Tag, not the link text. Only tags beginning with "HTTP" in
        ' any case are offered to OpenUrl. A handler sets bDone to True to stop Process.Start, and
        ' any other non-empty tag goes straight to Process.Start.
        If Len(Me.Tag) > 0 Then
            If UCase(Strings.Left(Me.Tag, 4)) = "HTTP" Then
                RaiseEvent OpenUrl(Me.Tag, bDone)
            End If
            If bDone = False Then
                Process.Start(Me.Tag)
            End If
        End If
    End Sub

    Private Sub lnkValue_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkValue.MouseEnter
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & "  @  ctlInput.lnkValue_MouseEnter") : Resume Next
L1:
        ' The link is underlined only when a target exists; MouseLeave always restores the regular
        ' style.
        If Len(Me.Tag) > 0 Then
            SetLabelFont(lnkValue, FontStyle.Underline, m_LinkFont)
        End If
    End Sub

    Private Sub lnkValue_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkValue.MouseLeave
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & "  @  ctlInput.lnkValue_MouseLeave") : Resume Next
L1:
        SetLabelFont(lnkValue, FontStyle.Regular, m_LinkFont)
    End Sub
End Class
