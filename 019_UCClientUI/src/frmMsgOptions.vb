''' <summary>
''' A small modal picker that returns a text token. ShowEmo and ShowFont each reveal one panel at
''' the top of the form and place the form at the given point. When gTranslate exists, they mirror
''' the layout for right-to-left languages, then block until the form closes. Clicking an emoticon
''' or a Bold/Italic/Underline label stores its token in m_Text and closes the form. Losing focus or
''' pressing any key closes it with m_Text untouched.
''' </summary>
Public Class frmMsgOptions
    ''' <summary>
    ''' Holds the chosen token, and stays empty if the dialog closes before any selection.
    ''' </summary>
    Private m_Text As String = ""

    Public Function ShowEmo(ByVal _Location As Point) As String
        On Error GoTo oops
        GoTo errorexit
oops:
        DealError(Err.Description & "  @  frmMsgOptions.ShowEmo")
        Resume Next
errorexit:
        pnlEmo.Top = 0
        pnlEmo.Visible = True
        Me.Location = _Location
        If Not gTranslate Is Nothing Then
            Me.RightToLeft = gTranslate.RightToLeft
            ' RightToLeftLayout is Boolean, so the RightToLeft enum value is converted: No (0)
            ' gives False, and any other value gives True.
            Me.RightToLeftLayout = CBool(gTranslate.RightToLeft)
        End If
        Me.ShowDialog()
        Return m_Text
    End Function

    Public Function ShowFont(ByVal _Location As Point) As String
        On Error GoTo oops
        GoTo errorexit
oops:
        DealError(Err.Description & "  @  frmMsgOptions.ShowFont")
        Resume Next
errorexit:
        pnlFont.Top = 0
        pnlFont.Visible = True
        Me.Location = _Location
        If Not gTranslate Is Nothing Then
            Me.RightToLeft = gTranslate.RightToLeft
            Me.RightToLeftLayout = CBool(gTranslate.RightToLeft)
        End If
        Me.ShowDialog()
        Return m_Text
    End Function

    ''' <summary>
    ''' Closing on deactivation dismisses the picker as soon as the user clicks elsewhere.
    ''' </summary>
    Private Sub frmMsgOptions_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        On Error GoTo oops
        GoTo errorexit
oops:
        DealError(Err.Description & "  @  frmMsgOptions.ShowEmo")
        Resume Next
errorexit:
        Me.Close()
    End Sub

    Private Sub emo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles emo3.Click, emo2.Click, emo1.Click, emo4.Click
        On Error GoTo oops
        GoTo errorexit
oops:
        DealError(Err.Description & "  @  frmMsgOptions.emo_Click")
        Resume Next
errorexit:
        ' sender.Name is resolved at run time, and a name not listed leaves m_Text unchanged.
        Select Case (sender.Name)
            Case "emo1"
                m_Text = ":-)"
            Case "emo2"
                m_Text = ":-("
            Case "emo3"
                m_Text = ";-)"
            Case "emo4"
                m_Text = ":-S"
        End Select
        Me.Close()
    End Sub

    Private Sub frmMsgOptions_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        On Error GoTo oops
        GoTo errorexit
oops:
        DealError(Err.Description & "  @  frmMsgOptions.frmMsgOptions_KeyPress")
        Resume Next
errorexit:
        Me.Close()
    End Sub

    Private Sub lblBold_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblUnderline.Click, lblItalic.Click, lblBold.Click
        On Error GoTo oops
        GoTo errorexit
oops:
        DealError(Err.Description & "  @  frmMsgOptions.emo_Click")
        Resume Next
errorexit:
        Select Case (sender.Name)
            Case "lblBold"
                m_Text = "B"
            Case "lblItalic"
                m_Text = "I"
            Case "lblUnderline"
                m_Text = "U"
        End Select
        Me.Close()
    End Sub
End Class
