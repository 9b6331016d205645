' Provides a collapsible section header that holds a list of child rows, either ctlItem entries or
' nested ctlSection controls, stacked in ItemPanel. The RightToLeft setter lays out the header
' icon and label, and the Text setter reruns it. Add and ShowItem change the rows, then resize the
' control, and Panel_Click animates Height between collapsed and expanded. Collapsed is the exact
' height Panel.Height + 6, which Panel_Click tests to choose whether to expand or collapse.
Option Compare Binary
Option Explicit On

Public Class ctlSection

    Public Overrides Property Text() As String
        Get
            Text = Label.Text
        End Get
        Set(ByVal Value As String)
            ' The label's width may have changed, so reassigning RightToLeft below reruns its
            ' setter to recompute right-aligned positions.
            Label.Text = Value

            'Force Recheck of Position
            RightToLeft = RightToLeft
        End Set
    End Property

    Public Overrides Property RightToLeft() As System.Windows.Forms.RightToLeft
        Get
            RightToLeft = MyBase.RightToLeft
        End Get
        Set(ByVal Value As System.Windows.Forms.RightToLeft)
            ' Offsets depend on ImageRight. With right-to-left, the label's right edge sits 4 px
            ' from the panel edge if the icon is on the right, or 32 px to leave room for it. The
            ' icon then goes to the opposite side from the text.
            If Value = RightToLeft.Yes Then
                Label.Left = Panel.Width - Label.Width - IIf(ImageRight, 4, 32)
                Label.RightToLeft = Value
                Label.Anchor = AnchorStyles.Right Or AnchorStyles.Top
                Pic.Left = IIf(ImageRight, 8, Panel.Width - Pic.Width - 4)
                Pic.Anchor = IIf(ImageRight, AnchorStyles.Left, AnchorStyles.Right)
            Else
                Label.Left = IIf(ImageRight, 4, 32)
                Pic.Left = IIf(ImageRight, Panel.Width - Pic.Width - 8, 4)
                Pic.Anchor = IIf(ImageRight, AnchorStyles.Right, AnchorStyles.Left)
            End If
            ' A right-side icon is always forced to 16x16 at top 8, whatever size the image has.
            If ImageRight Then
                Pic.Size = New System.Drawing.Size(16, 16)
                Pic.Top = 8
            End If
            MyBase.RightToLeft = Value
            Label.RightToLeft = Value
        End Set
    End Property

    Public Overrides Property BackColor() As System.Drawing.Color
        Get
            BackColor = MyBase.BackColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            ' The side images picL and picR must follow the control's colour or they show as
            ' patches.
            MyBase.BackColor = Value
            picL.BackColor = Value
            picR.BackColor = Value
        End Set
    End Property

    Private m_Picture As String
    Public Property PictureName() As String
        Get
            Return m_Picture
        End Get
        Set(ByVal Value As String)
            m_Picture = Value

            ' Only the name is stored here, while Picture sets an image without changing
            ' PictureName. Add reads m_Picture to choose the child icons.
            Pic.Image = Resources.GetPicture(Value)
        End Set
    End Property

    Public WriteOnly Property Picture() As System.Drawing.Image
        Set(ByVal Value As System.Drawing.Image)
            Pic.Image = Value
        End Set
    End Property

    ''' <summary>
    ''' When true, Add passes each item text through QT before display. ImageRight is read by the
    ''' RightToLeft layout.
    ''' </summary>
    Friend m_Translate As Boolean = True
    Friend ImageRight As Boolean = False

    Const ADDHEIGHT = 16

    Public Sub Clear()
        ItemPanel.Controls.Clear()
        RedrawSize()
    End Sub

    Public Sub Add(ByVal sId As String, ByVal sText As String, Optional ByVal bTop As Boolean = False)

        Dim c As New ctlItem
        ' The first ctlItem created anywhere is recorded in a shared field on ctlItem, not per
        ' section.
        If ctlItem.FirstItem Is Nothing Then
            ctlItem.FirstItem = c
        End If
        c.Dock = DockStyle.Top

        If m_Translate Then
            c.Text = QT(sText, False, "", "")
        Else
            c.Text = sText
        End If
        c.Tag = sId
        c.RightToLeft = RightToLeft
        c.ForeColor = Color.Black

        ' Example: sId "Acct:Foo" gives InStr 5, so Mid takes "Foo" and the path
        ' "\Accounts\Foo\Icon16". If no icon loads, the section's own picture is used instead.
        If UCase(m_Picture) = "INTEGRATION24" And Len(sId) > 6 Then
            'Check to see if we have an integration provider.. otherwise set to default section picture
            c.Pic.Image = Resources.GetPicture("\Accounts\" & Mid(sId, InStr(sId & ":", ":") + 1) & "\Icon16")
            If c.Pic.Image Is Nothing Then c.PictureName = m_Picture
        Else
            ' Without a section picture, the prefix before the first colon plus "16" is used, so
            ' "Mail:Inbox" gives "Mail16". An id with no colon uses the whole id.
            c.PictureName = IIf(Len(m_Picture) > 0, m_Picture, Strings.Left(sId, InStr(sId & ":", ":") - 1) & "16")
        End If

        ItemPanel.Controls.Add(c)
        ' Top-docked controls stack by z-order: SendToBack puts the row first at the top, and
        ' BringToFront puts it after existing rows.
        If bTop Then
            c.SendToBack()
        Else
            c.BringToFront()
        End If
        ' Height counts every child as 23 px plus one header row. For 3 children it is (3+1)*23+16
        ' = 108.
        Height = (ItemPanel.Controls.Count + 1) * 23 + ADDHEIGHT
    End Sub

    Public Sub Add(ByVal s As ctlSection)
        On Error GoTo DoneError

        s.Dock = DockStyle.Top
        s.RightToLeft = RightToLeft
        ItemPanel.Controls.Add(s)
        s.BringToFront()
        RedrawSize()
        Exit Sub

DoneError:
        DealError(Err.Description & "  @  ctlSection.Add2")
        Resume Next
    End Sub

    Public Sub ShowItem(ByVal sId As String, ByVal bShow As Boolean)
        On Error GoTo DoneError

        Dim c As Control
        ' Every child whose Tag matches is toggled, so duplicate ids are all shown or hidden
        ' together.
        For Each c In ItemPanel.Controls
            If c.Tag = sId Then
                c.Visible = bShow
            End If
        Next c

        RedrawSize()
        Exit Sub

DoneError:
        DealError(Err.Description & "  @  ctlSection.ShowItem")
        Resume Next
    End Sub

    Public Sub RedrawSize()
        On Error GoTo DoneError

        Dim i As Integer

        Dim c As Control
        For Each c In ItemPanel.Controls
            If c.Visible Then
                i = i + c.Height
            End If
        Next c

        ' Only visible rows count. The extra 7 px matches the final height Panel_Click reaches
        ' when expanding.
        Height = Panel.Height + i + 7
        Exit Sub

DoneError:
        DealError(Err.Description & "  @  ctlSection.RedrawSize")
        Resume Next

    End Sub
    Public Sub Panel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Pic.Click, Label.Click, Panel.Click
        On Error GoTo DoneError

        Dim iHeight As Integer

        Dim d As DateTime = DateTime.Now
        Dim fElapsed As Single
        Dim iStart As Integer = Height

        ' Any height other than exactly Panel.Height + 6 is treated as expanded, so the click
        ' collapses it.
        If Height = Panel.Height + 6 Then
            Dim c As Control
            ItemPanel.Visible = True
            For Each c In ItemPanel.Controls
                iHeight += c.Height
            Next
            iHeight += Panel.Height

            Dim i As Integer
            ' The step grows by the milliseconds since the last pass as well as by 1, so the
            ' animation advances with elapsed time rather than loop count.
            For i = iStart To iHeight
                fElapsed = DateTime.Now.Subtract(d).Milliseconds
                d = DateTime.Now
                i += fElapsed
                ' Adding 16 - 9 ends at the target plus 7, which matches RedrawSize when all rows
                ' are visible. The hidden rows are counted here too.
                Height = Math.Min(i, iHeight) + ADDHEIGHT - 9
            Next
        Else
            iHeight = Panel.Height + 6
            Dim i As Integer
            ' The height shrinks by elapsed milliseconds each pass and is clamped at the collapsed
            ' height. ItemPanel is hidden only after the loop ends.
            For i = iStart To iHeight Step -1
                fElapsed = DateTime.Now.Subtract(d).Milliseconds
                d = DateTime.Now
                i -= fElapsed
                Height = Math.Max(i, iHeight)
            Next
            ItemPanel.Visible = False
        End If
        Exit Sub

DoneError:
        DealError(Err.Description & "  @  ctlSection.Panel_Click")
        Resume Next

    End Sub


    Public Sub New()
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        picL.Image = libBranding.GetBrandingImage("SectionL")
        picR.Image = libBranding.GetBrandingImage("SectionR")
        Panel.BackgroundImage = libBranding.GetBrandingImage("Section")
        ForeColor = libBranding.GetBrandingColor("ConfigSectionTextColor", ForeColor)

        ' When ConfigSectionIcons is turned off (it defaults to 1), the icon is hidden and the
        ' label moves into its place.
        If IsFalse(libBranding.GetBrandingInteger("ConfigSectionIcons", 1)) Then
            Pic.Visible = False
            Label.Left = Pic.Left
        End If
    End Sub

    
End Class
