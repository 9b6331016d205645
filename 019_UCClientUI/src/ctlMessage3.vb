Imports UCClient

Partial Public Class ctlMessage3
    Inherits UserControl
    ''' <summary>
    ''' SizeToFit calls this to read rtb's window style, so it can test whether the WS_VSCROLL bit
    ''' (a visible vertical scrollbar) is set.
    ''' </summary>
    Declare Function GetWindowLong Lib "user32" _
      Alias "GetWindowLongA" (ByVal hwnd As Integer, _
      ByVal nIndex As Integer) As Integer

    Private Const WS_VSCROLL = &H200000
    Private Const GWL_STYLE = (-16)
    ''' <summary>
    ''' Governs both the emoticon and style-marker expansion in the Rtf and Text setters. When
    ''' False, incoming codes and markers are stored as literal text.
    ''' </summary>
    Public ExpandEmoticons As Boolean = True
    ''' <summary>
    ''' When True, rtb_TextChanged calls SizeToFit, but only while the control is Visible.
    ''' </summary>
    Public AllowExpand As Boolean = False
    Private m_BottomGap As Integer = 0
    Private m_From As String = ""

    ''' <summary>
    ''' Each code is exactly three characters. rtb_TextChanged relies on this by reading a
    ''' 3-character window and replacing a selection of length 3.
    ''' </summary>
    Const emoTxtSmile = ":-)"
    Const emoTxtWink = ";-)"
    Const emoTxtSad = ":-("
    Const emoTxtConfused = ":-S"


    ''' <summary>
    ''' Five-character plain-text tokens that stand in for RTF bold, italic and underline control
    ''' words, so stored messages carry no raw RTF formatting.
    ''' </summary>
    Const fontBoldOn = "#BD1#"
    Const fontBoldOff = "#BD0#"
    Const fontItalicOn = "#IT1#"
    Const fontItalicOff = "#IT0#"
    Const fontUnderlineOn = "#UL1#"
    Const fontUnderlineOff = "#UL0#"

    Public Event Changed(sender As Object, e As EventArgs)
    Public Event EscapePressed(sender As Object, e As EventArgs)
    Public Event EnterPressed(sender As Object, e As EventArgs)
    Public Event CtrlEnterPressed(sender As Object, e As EventArgs)

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
    Public Property FromText() As String
        Get
            Return m_From
        End Get
        Set(ByVal value As String)
            m_From = value
        End Set
    End Property

    Public Overloads Property [Readonly]() As Boolean
        Get
            Return rtb.ReadOnly
        End Get
        Set(ByVal value As Boolean)
            rtb.ReadOnly = value
            btnEmo.Visible = Not value
            btnEmo.Visible = False
            btnFont.Visible = Not value
            ' Read-only mode uses margin 0. Editable mode leaves 30 px beside the buttons, clamped
            ' at 0. For example, a width of 200 gives 170, and a width of 20 gives -10, which
            ' becomes 0.
            rtb.RightMargin = Math.Max(IIf(value, 0, (Me.ClientSize.Width - 30)), 0)
        End Set
    End Property

    Overloads Property MessageColor As Color
        Get
            Return rtb.BackColor
        End Get
        Set(ByVal value As Color)
            rtb.BackColor = value
        End Set
    End Property

    Overloads Property Rtf() As String
        Get
            ' On error, DealError gets the message tagged with this location, and Resume Next
            ' continues at the statement after the failing one. The GoTo jumps past the handler on
            ' entry. Every routine below uses the same pattern.
            On Error GoTo Err
            GoTo ResumeNext
Err:        Call DealError(Err.Description & "  @  ctlMessage.Rtf-Get")
            Resume Next
ResumeNext:
            Dim oRtf As String = rtb.Rtf
            ' Turns picture fragments from the resources back into their text codes, undoing what
            ' the setters and rtb_TextChanged inserted.
            oRtf = Replace(oRtf, My.Resources.emoPicSmile, emoTxtSmile, 1, -1, CompareMethod.Text)
            oRtf = Replace(oRtf, My.Resources.emoPicSad, emoTxtSad, 1, -1, CompareMethod.Text)
            oRtf = Replace(oRtf, My.Resources.emoPicWink, emoTxtWink, 1, -1, CompareMethod.Text)
            oRtf = Replace(oRtf, My.Resources.emoPicConfused, emoTxtConfused, 1, -1, CompareMethod.Text)

            oRtf = Replace(oRtf, "\ul\", fontUnderlineOn & "\", 1, -1, CompareMethod.Text)
            oRtf = Replace(oRtf, "\ulnone\", fontUnderlineOff & "\", 1, -1, CompareMethod.Text)
            oRtf = Replace(oRtf, "\b\", fontBoldOn & "\", 1, -1, CompareMethod.Text)
            oRtf = Replace(oRtf, "\b0\", fontBoldOff & "\", 1, -1, CompareMethod.Text)
            oRtf = Replace(oRtf, "\i\", fontItalicOn & "\", 1, -1, CompareMethod.Text)
            oRtf = Replace(oRtf, "\i0\", fontItalicOff & "\", 1, -1, CompareMethod.Text)

            ' The setters map each marker back to the word plus a space, so the space dropped here
            ' is restored on the way in. CompareMethod.Text also matches upper-case forms such as
            ' "\B ".
            oRtf = Replace(oRtf, "\ul ", fontUnderlineOn, 1, -1, CompareMethod.Text)
            oRtf = Replace(oRtf, "\ulnone ", fontUnderlineOff, 1, -1, CompareMethod.Text)
            oRtf = Replace(oRtf, "\b ", fontBoldOn, 1, -1, CompareMethod.Text)
            oRtf = Replace(oRtf, "\b0 ", fontBoldOff, 1, -1, CompareMethod.Text)
            oRtf = Replace(oRtf, "\i ", fontItalicOn, 1, -1, CompareMethod.Text)
            oRtf = Replace(oRtf, "\i0 ", fontItalicOff, 1, -1, CompareMethod.Text)
            Return oRtf
        End Get
        Set(ByVal value As String)
            On Error GoTo Err
            GoTo ResumeNext
Err:        Call DealError(Err.Description & "  @  ctlMessage.Rtf-Set")
            Resume Next
ResumeNext:
            Dim rtfTxt As String = value
            ' Formatting markers are expanded only under ExpandEmoticons as well.
            If ExpandEmoticons Then
                rtfTxt = Replace(rtfTxt, emoTxtSmile, My.Resources.emoPicSmile, 1, -1, CompareMethod.Text)
                rtfTxt = Replace(rtfTxt, emoTxtSad, My.Resources.emoPicSad, 1, -1, CompareMethod.Text)
                rtfTxt = Replace(rtfTxt, emoTxtWink, My.Resources.emoPicWink, 1, -1, CompareMethod.Text)
                rtfTxt = Replace(rtfTxt, emoTxtConfused, My.Resources.emoPicConfused, 1, -1, CompareMethod.Text)

                rtfTxt = Replace(rtfTxt, fontUnderlineOn, "\ul ", 1, -1, CompareMethod.Text)
                rtfTxt = Replace(rtfTxt, fontUnderlineOff, "\ulnone ", 1, -1, CompareMethod.Text)
                rtfTxt = Replace(rtfTxt, fontBoldOn, "\b ", 1, -1, CompareMethod.Text)
                rtfTxt = Replace(rtfTxt, fontBoldOff, "\b0 ", 1, -1, CompareMethod.Text)
                rtfTxt = Replace(rtfTxt, fontItalicOn, "\i ", 1, -1, CompareMethod.Text)
                rtfTxt = Replace(rtfTxt, fontItalicOff, "\i0 ", 1, -1, CompareMethod.Text)
            End If
            rtb.Rtf = rtfTxt
        End Set
    End Property

    Overloads Overrides Property [Text]() As String
        Get
            On Error GoTo Err
            GoTo ResumeNext
Err:        Call DealError(Err.Description & "  @  ctlMessage.Text-Get")
            Resume Next
ResumeNext:
            ' Builds plain text from the marker form of Rtf, so the result holds emoticon codes
            ' and #XX# markers instead of pictures and formatting. The temporary box is disposed
            ' after its Text is read.
            Dim tempRtb As New RichTextBox
            tempRtb.Rtf = Me.Rtf
            Dim oRes As String = tempRtb.Text
            tempRtb.Dispose()
            Return oRes
        End Get
        Set(ByVal value As String)
            On Error GoTo Err
            GoTo ResumeNext
Err:        Call DealError(Err.Description & "  @  ctlMessage.Text-Set")
            Resume Next
ResumeNext:
            ' Lets rtb generate valid RTF for the plain text first, then substitutes codes and
            ' markers inside it. The markers and emoticon codes pass through as literal
            ' characters.
            rtb.Text = value
            Dim rtfTxt As String = rtb.Rtf
            If ExpandEmoticons Then
                rtfTxt = Replace(rtfTxt, emoTxtSmile, My.Resources.emoPicSmile, 1, -1, CompareMethod.Text)
                rtfTxt = Replace(rtfTxt, emoTxtSad, My.Resources.emoPicSad, 1, -1, CompareMethod.Text)
                rtfTxt = Replace(rtfTxt, emoTxtWink, My.Resources.emoPicWink, 1, -1, CompareMethod.Text)
                rtfTxt = Replace(rtfTxt, emoTxtConfused, My.Resources.emoPicConfused, 1, -1, CompareMethod.Text)
                rtfTxt = Replace(rtfTxt, fontUnderlineOn, "\ul ", 1, -1, CompareMethod.Text)
                rtfTxt = Replace(rtfTxt, fontUnderlineOff, "\ulnone ", 1, -1, CompareMethod.Text)
                rtfTxt = Replace(rtfTxt, fontBoldOn, "\b ", 1, -1, CompareMethod.Text)
                rtfTxt = Replace(rtfTxt, fontBoldOff, "\b0 ", 1, -1, CompareMethod.Text)
                rtfTxt = Replace(rtfTxt, fontItalicOn, "\i ", 1, -1, CompareMethod.Text)
                rtfTxt = Replace(rtfTxt, fontItalicOff, "\i0 ", 1, -1, CompareMethod.Text)
            End If
            rtb.Rtf = rtfTxt
        End Set
    End Property

    ReadOnly Property RichTextBox() As RichTextBox
        Get
            Return rtb
        End Get
    End Property

    Private Sub rtb_KeyPress(sender As Object, e As KeyPressEventArgs) Handles rtb.KeyPress
        On Error GoTo Err
        GoTo ResumeNext
Err:    Call DealError(Err.Description & "  @  ctlMessage.rtb_KeyPress")
        Resume Next
ResumeNext:
        Dim tFS As Integer
        ' Enter, Escape and Ctrl+Enter arrive as CR, ESC and LF characters. They are only reported
        ' through events and are not marked handled.
        If e.KeyChar = vbCr Then
            RaiseEvent EnterPressed(sender, e)
        ElseIf e.KeyChar = Chr(27) Then
            RaiseEvent EscapePressed(sender, e)
        ElseIf e.KeyChar = vbLf Then
            RaiseEvent CtrlEnterPressed(sender, e)
        ElseIf e.KeyChar = Chr(2) Then 'ctrl+B
            ' Rebuilds the style from the FontStyle bits Bold=1, Italic=2 and Underline=4, with
            ' the target bit flipped. For example, bold plus italic gives 0+2+0 = 2, which is
            ' italic only. Only these three bits are carried over. e.Handled stops the control
            ' character from being inserted.
            tFS = IIf(rtb.SelectionFont.Bold, 0, 1) + IIf(rtb.SelectionFont.Italic, 2, 0) + IIf(rtb.SelectionFont.Underline, 4, 0)
            rtb.SelectionFont = New Font(rtb.SelectionFont, tFS)
            e.Handled = True
        ElseIf e.KeyChar = ControlChars.Tab Then 'ctrl+I
            tFS = IIf(rtb.SelectionFont.Bold, 1, 0) + IIf(rtb.SelectionFont.Italic, 0, 2) + IIf(rtb.SelectionFont.Underline, 4, 0)
            rtb.SelectionFont = New Font(rtb.SelectionFont, tFS)
            e.Handled = True
        ElseIf e.KeyChar = Chr(21) Then 'ctrl+U
            tFS = IIf(rtb.SelectionFont.Bold, 1, 0) + IIf(rtb.SelectionFont.Italic, 2, 0) + IIf(rtb.SelectionFont.Underline, 0, 4)
            rtb.SelectionFont = New Font(rtb.SelectionFont, tFS)
            e.Handled = True
        End If
    End Sub

    Private Sub rtb_TextChanged(sender As Object, e As EventArgs) Handles rtb.TextChanged
        On Error GoTo Err
        GoTo ResumeNext
Err:    Call DealError(Err.Description & "  @  ctlMessage.rtb_TextChanged")
        Resume Next
ResumeNext:

        ' Mid$ is 1-based, so start p = SelectionStart-2 covers the three characters just before
        ' the caret. For example, with "hi :-)" and the caret at 6, p=4 and Mid gives ":-)". Then
        ' SelectionStart=p-1=3 selects the code for replacement. The caret must be at 3 or more.
        Dim p As Long = rtb.SelectionStart - 2
        Dim tm As String

        If p > 0 Then
            tm = Mid$(rtb.Text, p, 3)
            Select Case tm
                Case emoTxtSmile
                    rtb.SelectionStart = p - 1
                    rtb.SelectionLength = 3
                    InsertPicture(My.Resources.emoPicSmile)
                Case emoTxtWink
                    rtb.SelectionStart = p - 1
                    rtb.SelectionLength = 3
                    InsertPicture(My.Resources.emoPicWink)
                Case emoTxtSad
                    rtb.SelectionStart = p - 1
                    rtb.SelectionLength = 3
                    InsertPicture(My.Resources.emoPicSad)
                Case emoTxtConfused
                    rtb.SelectionStart = p - 1
                    rtb.SelectionLength = 3
                    InsertPicture(My.Resources.emoPicConfused)
            End Select
        End If

        ' Render hides the control while it fills it, so this skips resizing on every intermediate
        ' change.
        If AllowExpand And Visible Then
            SizeToFit()
        End If

        RaiseEvent Changed(sender, e)
    End Sub

    Public Sub SizeToFit()
        On Error GoTo Err
        GoTo ResumeNext
Err:    Call DealError(Err.Description & "  @  ctlMessage.SizeToFit")
        Resume Next
ResumeNext:

        Dim lngStyle As Long
        '                          (+2 pixel borders, 5 twips spacing at top)
        Me.Height = Math.Max(Me.Height, rtb.PreferredHeight * rtb.Lines.Length + m_BottomGap + 5)
        Application.DoEvents()

        For i = 1 To 50 ' (avoid a potential infinite loop with odd-sized fonts or in high DPI resolutions)
            lngStyle = GetWindowLong(rtb.Handle, GWL_STYLE) And WS_VSCROLL
            If lngStyle = 0 Then
                'no scrollbars
                Exit For
            Else
                ' Grows 5 px per pass until rtb drops its vertical scrollbar. It keeps the control
                ' scrolled into view inside its parent, which must be a ScrollableControl for the
                ' cast.
                Me.Height = Me.Height + 5
                CType(Me.Parent, ScrollableControl).ScrollControlIntoView(Me)
                Application.DoEvents()
            End If
        Next
    End Sub

    Public Overloads Sub InsertPicture(ByVal sPicture As String)
        'works with autoinserting emoticons and  real life view of an /RTF-typed message.

        On Error GoTo Err
        GoTo ResumeNext
Err:    Call DealError(Err.Description & "  @  ctlMessage.InsertPicture")
        Resume Next
ResumeNext:
        ' Wraps the fragment as a standalone RTF document, so it replaces the current selection.
        rtb.SelectedRtf = "{\rtf1 " & sPicture & "}"
    End Sub

    Public Overloads Sub InsertPicture(ByVal png As Image)
        On Error GoTo Err
        GoTo ResumeNext
Err:    Call DealError(Err.Description & "  @  ctlMessage.InsertPicture2")
        Resume Next
ResumeNext:
        Dim stream As New System.IO.MemoryStream
        png.Save(stream, System.Drawing.Imaging.ImageFormat.Png)
        Dim bytes As Byte() = stream.ToArray()
        ' The PNG bytes become continuous hex digits. For example, bytes 0A,FF give "0A-FF", then
        ' "0AFF". This is the form \pict\pngblip expects, with picw and pich taken from the
        ' image's pixel size.
        Dim hexString = System.BitConverter.ToString(bytes, 0).Replace("-", String.Empty)
        Dim s As String = "{\rtf1\ansi\deff0 hi {\pict\pngblip\picw" & png.Width & "\pich" & png.Height & " " & vbNewLine & hexString _
                 & vbNewLine & "} bye }"
        rtb.SelectedRtf = s
    End Sub

    Public Overloads Sub Clear()
        On Error GoTo Err
        GoTo ResumeNext
Err:    Call DealError(Err.Description & "  @  ctlMessage.Clear")
        Resume Next
ResumeNext:
        rtb.Clear()
    End Sub

    Public Sub RemoveLastCharacter()
        On Error GoTo Err
        GoTo ResumeNext
Err:    Call DealError(Err.Description & "  @  ctlMessage.RemoveLastCharacter")
        Resume Next
ResumeNext:
        Dim tSelStart As Long = rtb.SelectionStart
        ' Selects the one character before the caret and replaces it with empty RTF. This works
        ' even when that character is an inserted picture.
        rtb.SelectionStart = tSelStart - 1
        rtb.SelectionLength = 1
        rtb.SelectedRtf = ""
    End Sub

    Private Sub ctlMessage_Resize(sender As Object, e As EventArgs) Handles MyBase.Resize, rtb.ClientSizeChanged
        On Error GoTo Err
        GoTo ResumeNext
Err:    Call DealError(Err.Description & "  @  ctlMessage.ctlMessage_Resize")
        Resume Next
ResumeNext:
        ' Re-runs the Readonly setter so RightMargin is recomputed for the new width.
        Me.Readonly = Me.Readonly
        ' With right-to-left layout the buttons sit at the left edge. Otherwise they sit 18 px in
        ' from rtb's right client edge, sharing one column.
        If gTranslate.RightToLeft Then
            btnEmo.Left = 1
            btnFont.Left = 1
        Else
            btnEmo.Left = rtb.ClientSize.Width - 18
            btnFont.Left = btnEmo.Left
        End If
        rtb.Size = New Size(Me.Width - 5, Me.Height - 5)
    End Sub

    Private Sub btnFont_Click(sender As Object, e As EventArgs) Handles btnFont.Click
        On Error GoTo Err
        GoTo ResumeNext
Err:    Call DealError(Err.Description & "  @  ctlMessage.btnFont_Click")
        Resume Next
ResumeNext:
        ' The popup position uses btnEmo's X, which matches btnFont's because Resize puts them in
        ' one column. The popup is placed relative to the parent form's screen position.
        Dim tmResult As String = (New frmMsgOptions).ShowFont(New Point(btnEmo.Location.X + Me.ParentForm.Left + 31, Me.Location.Y + btnFont.Top + Me.ParentForm.Top + 32))
        Select Case tmResult
            Case "B"
                rtb.SelectionFont = New Font(rtb.SelectionFont, rtb.SelectionFont.Style Xor FontStyle.Bold)
            Case "I"
                rtb.SelectionFont = New Font(rtb.SelectionFont, rtb.SelectionFont.Style Xor FontStyle.Italic)
            Case "U"
                rtb.SelectionFont = New Font(rtb.SelectionFont, rtb.SelectionFont.Style Xor FontStyle.Underline)
        End Select
        rtb.Focus()
    End Sub

    Private Sub btnEmo_Click(sender As Object, e As EventArgs) Handles btnEmo.Click
        On Error GoTo Err
        GoTo ResumeNext
Err:    Call DealError(Err.Description & "  @  ctlMessage.btnEmo_Click")
        Resume Next
ResumeNext:
        Dim tmResult As String = (New frmMsgOptions).ShowEmo(New Point(btnEmo.Location.X + Me.ParentForm.Left + 31, Me.Location.Y + btnEmo.Top + Me.ParentForm.Top + 30))
        ' Concatenating with "" turns a Nothing result into an empty string. The inserted code
        ' then fires rtb_TextChanged, which swaps it for a picture when the caret ends right after
        ' it.
        rtb.SelectedText = tmResult & ""
        rtb.Focus()
    End Sub

    Public Sub Render(xMessage As dbPacket)
        On Error GoTo Err
        GoTo ResumeNext
Err:    Call DealError(Err.Description & "  @  ctlMessage.Render")
        Resume Next
ResumeNext:
        Dim tSent As Date = xMessage("Sent", Now)
        ' Messages not sent today show the short date ("d"). Today's messages show the short time
        ' ("t").
        Dim tDate As String = Format(tSent, IIf(tSent.Date <> Now.Date, "d", "t"))

        rtb.Clear()
        Me.Visible = False
        ' The control is hidden and made read-only before filling. The Text setter expands markers
        ' and emoticons in the body, then the bold header goes in at position 0, ahead of the
        ' body.
        [Readonly] = True

        Text = xMessage("Body", Nothing)
        rtb.SelectionStart = 0
        rtb.SelectionLength = 0
        ' The user name passes through RtfEscape before it is embedded in the header fragment.
        rtb.SelectedRtf = "{\rtf1 \b1 " & RtfEscape(CStr(xMessage("CreateUser\Name", Nothing))) & " \b0 (" & tDate & "): }"

        Me.Visible = True
        ' A single resize runs once the content is complete and the control is visible again.
        SizeToFit()
    End Sub

    Private Sub rtb_LinkClicked(sender As Object, e As LinkClickedEventArgs) Handles rtb.LinkClicked
        On Error GoTo Err
        GoTo ResumeNext
Err:    Call DealError(Err.Description & "  @  ctlMessage.rtb_LinkClicked")
        Resume Next
ResumeNext:
        Dim linkUri As Uri = Nothing
        If Not Uri.TryCreate(e.LinkText, UriKind.Absolute, linkUri) Then
            Uri.TryCreate("http://" & e.LinkText, UriKind.Absolute, linkUri)
        End If
        If linkUri Is Nothing Then Exit Sub
        Select Case linkUri.Scheme
            Case Uri.UriSchemeHttp, Uri.UriSchemeHttps, Uri.UriSchemeFtp, Uri.UriSchemeMailto
                Process.Start(linkUri.AbsoluteUri)
        End Select
    End Sub
End Class
