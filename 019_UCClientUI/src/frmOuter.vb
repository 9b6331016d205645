''' <summary>
''' Draws a layered, per-pixel-alpha skin window around a separate child form and keeps the two in
''' step: it copies the child's size and position, and its own moves, resizes and closing pass back
''' to the child. Initialize must run before the form loads; it records the child, sizes the skin to
''' it, renders the skin through SetBitmap and hooks the child's FormClosed and LocationChanged
''' events. SetBitmap uses either a fixed branding bitmap or, when Resizeable is set, one that
''' PrepareBitmap composes from edge and corner pieces, then pushes it to the window with
''' UpdateLayeredWindow. On load the caption buttons and branding label get their images and
''' positions from libBranding. DoMaximize and DoMinimize use the m_Maximized flag and handle newer
''' systems by posting system commands to the child, and older ones by moving and sizing the skin
''' directly.
''' </summary>
Public Class frmOuter
    Public ChildForm As Form
    Public Index As Integer
    ''' <summary>
    ''' When True, SetBitmap rebuilds the skin from pieces at the current size instead of using one
    ''' fixed bitmap.
    ''' </summary>
    Public Resizeable As Boolean = False
    Private m_mainPanel As Panel = Nothing
    ''' <summary>
    ''' Prefix for every branding image key this form asks for, such as m_Name &amp; "TL" or m_Name
    ''' &amp; "Grip".
    ''' </summary>
    Private m_Name As String = "Slider"
    Private m_Bitmap As System.Drawing.Bitmap = Nothing
    ''' <summary>
    ''' Holds the last bitmap mirrored for right-to-left layout, so SetBitmap mirrors each bitmap
    ''' only once even though it runs on every resize.
    ''' </summary>
    Private m_Flipped As System.Drawing.Bitmap = Nothing
    ''' <summary>
    ''' Owns the composed skin from PrepareBitmap, so the previous one can be disposed when a new
    ''' one replaces it.
    ''' </summary>
    Private m_Prepared As Image = Nothing
    Private m_Maximized As Boolean = False
    Private picTL, picT, picTR As Bitmap
    Private picRT, picR, picBR As Bitmap
    Private picB, picBL, picL As Bitmap
    Private picLT As Bitmap
    ''' <summary>
    ''' Stays False until the skin has been moved or the child has been minimized or maximized;
    ''' ChildForm_LocationChanged keeps the skin hidden in Normal state until then.
    ''' </summary>
    Private m_HasShown As Boolean = False
    ''' <summary>
    ''' Set True only at the end of Initialize, so Form_LocationChanged does not touch ChildForm
    ''' before it has been assigned.
    ''' </summary>
    Friend m_Moving As Boolean = False
    ''' <summary>
    ''' Gate read by frmOuter_VisibleChanged: while the child is in Normal state, the skin can only
    ''' become visible if this is True.
    ''' </summary>
    Friend m_Visible As Boolean = False

    ''' <summary>
    ''' Resize grip at the bottom-right corner; it lives on the child form and forwards mouse-downs
    ''' as resize drags of this window.
    ''' </summary>
    Friend SideBR As New Label

    Protected Overrides ReadOnly Property CreateParams() As CreateParams
        Get
            On Error GoTo ErrorHandler
            'Gets params used when this forms window is created.
            Const WS_EX_LAYERED As Int32 = &H80000
            Dim CP As CreateParams = MyBase.CreateParams
            ' The layered style is what lets SetBitmap call UpdateLayeredWindow and draw the skin
            ' with per-pixel alpha.
            CP.ExStyle = CP.ExStyle Or WS_EX_LAYERED
            Return CP

ErrorHandler:
            Call DealError(Err.Description & " @ frmOuter.CreateParams")
            Resume Next

        End Get
    End Property

    Public Sub Initialize(ByVal _ChildForm As Form, ByVal sImage As String, ByVal bResizeable As Boolean)
        On Error GoTo ErrorHandler

        ' Sets up a form that will form the 'skin' around
        ' the Phone window.

        ChildForm = _ChildForm
        Me.Resizeable = bResizeable
        TopPanel.Visible = bResizeable
        m_Name = sImage
        If Len(m_Name) = 0 Then
            m_Name = "Slider"
        End If
        ' The skin takes the child's bounds before SetBitmap, because PrepareBitmap builds its
        ' bitmap at Me.Width by Me.Height.
        Me.Size = _ChildForm.Size
        Me.MinimumSize = _ChildForm.MinimumSize
        Me.MaximumSize = _ChildForm.MaximumSize
        Me.Location = _ChildForm.Location
        ' Looks the panel up by its key in the child's controls; frmOuter_Load and DoMaximize
        ' later position and size it.
        m_mainPanel = Me.ChildForm.Controls("MainPanel")

        ' Draw the bitmap
        SetBitmap()

        ' Create the window side grip
        SideBR.AutoSize = False
        SideBR.Image = libBranding.GetBrandingImage(sImage & "Grip")
        If SideBR.Image IsNot Nothing Then
            If gTranslate IsNot Nothing Then
                ' Mirrors the grip image for right-to-left layouts, matching the bottom-left hit
                ' test that SideBR_MouseDown sends in that case.
                If gTranslate.RightToLeft <> 0 Then SideBR.Image.RotateFlip(RotateFlipType.RotateNoneFlipX)
            End If
            SideBR.Size = SideBR.Image.Size
            SideBR.Parent = ChildForm
            ' Anchored to the bottom-right corner, so the grip follows the child as it resizes.
            SideBR.Location = New Point(Me.Width - SideBR.Image.Width, Me.Height - SideBR.Image.Height)
            SideBR.Anchor = CType(AnchorStyles.Right Or AnchorStyles.Bottom, AnchorStyles)
            SideBR.Cursor = Cursors.SizeNWSE
            SideBR.Visible = True
            SideBR.BringToFront()
            ' A label with an image is used here because it handles transparency.
            AddHandler SideBR.MouseDown, AddressOf SideBR_MouseDown
        End If

        ' The caption strip with its buttons is placed on the child form, so it is drawn above the
        ' child's content.
        TopPanel.Parent = ChildForm

        AddHandler ChildForm.FormClosed, AddressOf ChildForm_FormClosed
        AddHandler ChildForm.LocationChanged, AddressOf ChildForm_LocationChanged

        ' Only after this point does dragging the skin move the child along.
        m_Moving = True

        Exit Sub

ErrorHandler:
        Call DealError(Err.Description & "  @  frmOuter.Initialize")
        Resume Next
    End Sub

    Public Sub Initialize(ByVal _ChildForm As Form, ByVal iImage As Bitmap, ByVal bResizeable As Boolean)
        On Error GoTo ErrorHandler
        ChildForm = _ChildForm
        Me.Resizeable = bResizeable
        TopPanel.Visible = bResizeable
        ' The given bitmap is drawn as is unless bResizeable is True; in that case PrepareBitmap
        ' replaces it with a composed skin.
        m_Bitmap = iImage
        Me.Size = _ChildForm.Size
        Me.MinimumSize = _ChildForm.MinimumSize
        Me.MaximumSize = _ChildForm.MaximumSize
        Me.Location = _ChildForm.Location
        m_mainPanel = Me.ChildForm.Controls("MainPanel")

        SetBitmap()

        ' Create the window side grip
        SideBR.AutoSize = False
        ' The grip key comes from m_Name, which this overload never sets, so it keeps the field's
        ' current value.
        SideBR.Image = libBranding.GetBrandingImage(m_Name & "Grip")
        If SideBR.Image IsNot Nothing Then
            SideBR.Size = SideBR.Image.Size
            SideBR.Parent = Me.ChildForm
            SideBR.Location = New Point(Me.Width - SideBR.Image.Width, Me.Height - SideBR.Image.Height)
            SideBR.Anchor = CType(AnchorStyles.Right Or AnchorStyles.Bottom, AnchorStyles)
            SideBR.Visible = True
            SideBR.BringToFront()
            AddHandler SideBR.MouseDown, AddressOf SideBR_MouseDown
        End If

        AddHandler ChildForm.FormClosed, AddressOf ChildForm_FormClosed
        AddHandler ChildForm.LocationChanged, AddressOf ChildForm_LocationChanged
        m_Moving = True

        Exit Sub

ErrorHandler:
        Call DealError(Err.Description & "  @  frmOuter.Initialize2")
        Resume Next
    End Sub

    Private Sub ChildForm_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs)
        On Error GoTo ErrorHandler
        ' Closing the skin closes the child again through frmOuter_FormClosed, and the child then
        ' raises this event again; the static flag ends that loop after the first pass.
        Static bClosing As Boolean = False

        If bClosing Then Exit Sub
        bClosing = True

        Me.Close()

        Exit Sub

ErrorHandler:
        Call DealError(Err.Description & " @ frmOuter.ChildForm_FormClosed")
        Resume Next
    End Sub
    Public Sub ChildForm_LocationChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        On Error GoTo ErrorHandler

        ' This function sets the visibility of the bitmap based on the window state of the
        ' Child Form.
        Select Case ChildForm.WindowState
            Case FormWindowState.Maximized
                Me.Visible = False
                m_HasShown = True
            Case FormWindowState.Minimized
                Me.Visible = False
                m_HasShown = True
            Case FormWindowState.Normal
                ' Returning to Normal shows the skin again only if it was shown before, so a
                ' restore does not reveal a skin that never appeared.
                Me.Visible = m_HasShown
            Case Else

        End Select

        Exit Sub

ErrorHandler:
        Call DealError(Err.Description & " @ frmOuter.ChildForm_LocationChanged")
        Resume Next
    End Sub

    Private Sub SideBR_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        On Error GoTo ErrorHandler

        ' Releasing capture and posting a non-client button-down with a bottom-corner hit test
        ' makes Windows start a resize drag of the skin window; Form_Resize then carries the new
        ' size over to the child.
        Win32.ReleaseCapture()
        If gTranslate IsNot Nothing Then
            If gTranslate.RightToLeft <> 0 Then
                ' With right-to-left layout the grip is mirrored, so the drag uses the bottom-left
                ' corner.
                Win32.PostMessage(Me.Handle.ToInt32, WM_NCLBUTTONDOWN, HTBOTTOMLEFT, 0)
            Else
                Win32.PostMessage(Me.Handle.ToInt32, WM_NCLBUTTONDOWN, HTBOTTOMRIGHT, 0)
            End If
        Else
            Win32.PostMessage(Me.Handle.ToInt32, WM_NCLBUTTONDOWN, HTBOTTOMRIGHT, 0)
        End If
        Exit Sub

ErrorHandler:
        Call DealError(Err.Description & " @ frmOuter.SideBR_MouseDown")
        Resume Next
    End Sub

    Private Sub frmOuter_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        On Error GoTo ErrorHandler

        ChildForm.Close()
        Exit Sub

ErrorHandler:
        Call DealError(Err.Description & " @ frmOuter.Form_FormClose")
        Resume Next
    End Sub

    Public Sub Form_LocationChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LocationChanged
        On Error GoTo ErrorHandler
        'Move the child form along when the window is being dragged
        If m_Moving = False Then Exit Sub
        ' The child follows the skin's position, so both stay on top of each other while the skin
        ' is dragged.
        ChildForm.Location = Me.Location
        ChildForm.Focus()
        m_HasShown = True
        Exit Sub

ErrorHandler:
        Call DealError(Err.Description & " @ frmOuter.Form_LocationChanged")
        Resume Next
    End Sub

    Public Sub SetBitmap()
        On Error GoTo ErrorHandler
        ' Reentry guard: for example, PrepareBitmap raising MinimumSize can resize the form, which
        ' calls Form_Resize and then SetBitmap again while the first call is still running.
        Static bSetting As Boolean
        Dim blend As Win32.BLENDFUNCTION
        Dim screenDC, memDC, hBitmap, hOldBmp As IntPtr
        Dim topPos As Win32.Point
        Dim bitMapSize As Win32.Size
        Dim sourcePoint As Win32.Point

        If bSetting Then Exit Sub
        bSetting = True

        screenDC = Win32.GetDC(IntPtr.Zero)
        memDC = Win32.CreateCompatibleDC(screenDC)
        hBitmap = IntPtr.Zero
        hOldBmp = IntPtr.Zero

        If Resizeable Then
            PrepareBitmap()
        Else
            If m_Bitmap Is Nothing Then
                m_Bitmap = libBranding.GetBrandingImage(m_Name)
            End If
        End If

        If m_Bitmap Is Nothing Then
            ' Nothing to draw
        Else
            If gTranslate IsNot Nothing Then
                ' Comparing with m_Flipped stops a cached bitmap from flipping back on the next
                ' call; a newly composed bitmap is a different object and is flipped once.
                If gTranslate.RightToLeft <> 0 AndAlso m_Bitmap IsNot m_Flipped Then
                    m_Bitmap.RotateFlip(RotateFlipType.RotateNoneFlipX)
                    m_Flipped = m_Bitmap
                End If
            End If
            ' Passing a fully transparent background color keeps the bitmap's alpha channel in the
            ' GDI bitmap instead of blending it onto a solid color.
            hBitmap = m_Bitmap.GetHbitmap(Color.FromArgb(0))
            hOldBmp = Win32.SelectObject(memDC, hBitmap)
            bitMapSize = New Win32.Size(m_Bitmap.Width, m_Bitmap.Height)
            sourcePoint = New Win32.Point(0, 0)
            topPos = New Win32.Point(Me.Left, Me.Top)

            blend = New Win32.BLENDFUNCTION
            blend.BlendOp = AC_SRC_OVER
            blend.BlendFlags = 0
            ' Turns form opacity into a 0 to 255 constant alpha: 1.0 gives 255, and 0.5 gives
            ' 127.5, which CByte rounds to 128.
            blend.SourceConstantAlpha = CByte(Me.Opacity * 255)
            blend.AlphaFormat = AC_SRC_ALPHA

            ' Moves the window to its current position and sizes it to the bitmap, so the skin's
            ' window size follows the bitmap's dimensions.
            Win32.UpdateLayeredWindow(Me.Handle, screenDC, topPos, bitMapSize, memDC, sourcePoint, 0, blend, ULW_ALPHA)

            If (hBitmap <> IntPtr.Zero) Then
                ' The old bitmap is selected back into the memory DC before the GDI bitmap is
                ' deleted, because a bitmap still selected into a DC cannot be deleted.
                Win32.SelectObject(memDC, hOldBmp)
                Win32.DeleteObject(hBitmap)
            End If
        End If
        ' The screen and memory DCs are released whether or not a bitmap was drawn.
        Win32.ReleaseDC(IntPtr.Zero, screenDC)
        Win32.DeleteDC(memDC)
        bSetting = False

        Exit Sub

ErrorHandler:
        Call DealError(Err.Description & " @ frmOuter.SetBitmap")
        Resume Next
    End Sub

    Public Sub PrepareBitmap()
        On Error GoTo ErrorHandler

        ' Get the current images
        picTL = libBranding.GetBrandingImage(m_Name & "TL")
        picT = libBranding.GetBrandingImage(m_Name & "T")
        picTR = libBranding.GetBrandingImage(m_Name & "TR")
        picRT = libBranding.GetBrandingImage(m_Name & "RT")
        picR = libBranding.GetBrandingImage(m_Name & "R")
        picBR = libBranding.GetBrandingImage(m_Name & "BR")
        picB = libBranding.GetBrandingImage(m_Name & "B")
        picBL = libBranding.GetBrandingImage(m_Name & "BL")
        picL = libBranding.GetBrandingImage(m_Name & "L")
        picLT = libBranding.GetBrandingImage(m_Name & "LT")

        ' Composes corners, edges and a white interior into one bitmap the size of the window;
        ' nothing but the fill is drawn unless the left edge image exists.
        Dim newBmp As Image = New Bitmap(Me.Width, Me.Height)
        Dim gr As Graphics = Graphics.FromImage(newBmp)

        If Not picL Is Nothing Then
            ' We'll fill the window here to remove any spaces.
            ' This should help with bitmaps that use transparency that isn't
            ' otherwise used.

            gr.FillRectangle(Brushes.White, picL.Width, picT.Height, Me.Width - picL.Width - picR.Width + 4, Me.Height - picT.Height - picB.Height + 4)

            gr.DrawImageUnscaledAndClipped(picTL, New Rectangle(0, 0, picTL.Width, picTL.Height))
            gr.DrawImageUnscaledAndClipped(picTR, New Rectangle(Me.Width - picTR.Width, 0, picTR.Width, picTR.Height))
            gr.DrawImageUnscaledAndClipped(picLT, New Rectangle(0, picTL.Height, picLT.Width, picLT.Height))
            gr.DrawImageUnscaledAndClipped(picRT, New Rectangle(Me.Width - picRT.Width, picTR.Height, picRT.Width, picRT.Height))
            gr.DrawImageUnscaledAndClipped(picBL, New Rectangle(0, Me.Height - picBL.Height, picBL.Width, picBL.Height))

            Dim brT As New TextureBrush(picT)
            ' Edge pieces are tiled with TextureBrush rather than stretched; the extra pixel
            ' closes the gap before the top-right corner.
            gr.FillRectangle(brT, picTL.Width, 0, Me.Width - picTR.Width - picTL.Width + 1, picT.Height)
            brT.Dispose()

            ' Left side
            Dim brL As New TextureBrush(picL)
            gr.FillRectangle(brL, 0, picTL.Height + picLT.Height, picL.Width, Me.Height - picTL.Height - picLT.Height - picBL.Height + 1)
            brL.Dispose()

            ' The left and right sides need start and end bits

            gr.DrawImageUnscaledAndClipped(picBR, New Rectangle(Me.Width - picBR.Width, Me.Height - picBR.Height, picBR.Width, picBR.Height))
            ' A TextureBrush tiles from the graphics origin, so the origin is moved to the start
            ' of the bottom edge to align the first tile there, and moved back afterward.
            gr.TranslateTransform(picBL.Width, Me.Height - picB.Height)
            Dim brB As New TextureBrush(picB)
            gr.FillRectangle(brB, 0, 0, Me.Width - picBR.Width - picBL.Width, picB.Height)
            brB.Dispose()
            gr.TranslateTransform(-picBL.Width, -(Me.Height - picB.Height))

            ' Same origin shift for the right edge, starting below the top-right corner and its
            ' right-top cap; this transform is not undone because no further drawing follows.
            gr.TranslateTransform(Me.Width - picR.Width, picTR.Height + picRT.Height)
            Dim brR As New TextureBrush(picR)
            gr.FillRectangle(brR, 0, 0, picR.Width, Me.Height - picTR.Height - picRT.Height - picBR.Height)
            brR.Dispose()

            ' The skin cannot shrink below its corner pieces: width is TL plus TR, and height is
            ' TL plus LT plus BL.
            Me.MinimumSize = New Size(picTL.Width + picTR.Width, picTL.Height + picLT.Height + picBL.Height)
        End If

        gr.Dispose()
        ' The previous composition is disposed only after the new one is complete, and m_Bitmap
        ' points to the same new image.
        If m_Prepared IsNot Nothing Then m_Prepared.Dispose()
        m_Prepared = newBmp
        m_Bitmap = newBmp

        Exit Sub

ErrorHandler:
        Call DealError(Err.Description & " @ frmOuter.PrepareBitmap")
        Resume Next
    End Sub

    Public Sub Form_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        On Error GoTo ErrorHandler
        ' Reads gTranslate without a null check, unlike the other handlers.
        Dim bTranslated As Boolean = (gTranslate.RightToLeft <> 0)

        ' Center the branding logo across the top.
        labBranding.Left = ((Me.Width - 10) / 2) - (labBranding.Width / 2) + IIf(bTranslated, 45, -5)

        ' This section resizes the bitmap around our child form
        If ChildForm Is Nothing Then Exit Sub
        If Me.WindowState <> FormWindowState.Normal Then Exit Sub


        ' The child takes the skin's size, and the skin then copies back whatever size the child
        ' accepted, so both stay within the child's minimum and maximum sizes.
        ChildForm.Size = Me.Size
        Me.Size = ChildForm.Size

        ' Redraws the skin at the new size; for a resizeable skin this rebuilds the bitmap through
        ' PrepareBitmap.
        SetBitmap()

        Exit Sub

ErrorHandler:
        Call DealError(Err.Description & " @ frmOuter.Form_Resize")
        Resume Next
    End Sub

    Private Sub Form_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        On Error GoTo ErrorHandler

        Exit Sub

ErrorHandler:
        Call DealError(Err.Description & " @ frmOuter.KeyPress")
        Resume Next
    End Sub

    Public Sub Form_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        On Error GoTo ErrorHandler

        Me.BringToFront()
        Win32.ReleaseCapture()
        ' Sends a caption hit test so Windows starts a normal window drag of the skin;
        ' Form_LocationChanged then moves the child along.
        Win32.SendMessage(Me.Handle, WM_NCLBUTTONDOWN, HTCAPTION, 0)

        Exit Sub

ErrorHandler:
        Call DealError(Err.Description & " @ frmOuter.Form_MouseDown")
        Resume Next
    End Sub

    Private Sub frmOuter_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.GotFocus
        On Error GoTo ErrorHandler
        ' Instead of handing focus to the child right away, a timer does it, so the switch happens
        ' after the current activation finishes.
        FocusTimer.Enabled = True
        Exit Sub

ErrorHandler:
        Call DealError(Err.Description & " @ frmOuter.Form_GotFocus")
        Resume Next
    End Sub

    Private Sub FocusTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FocusTimer.Tick
        On Error GoTo ErrorHandler
        ChildForm.Focus()
        ' Turns itself off after one tick, so each GotFocus gives one hand-off.
        FocusTimer.Enabled = False
        Exit Sub

ErrorHandler:
        Call DealError(Err.Description & " @ frmOuter.FocusTimer_Tick")
        Resume Next
    End Sub

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        Return
    End Sub

    Private Sub frmOuter_VisibleChanged(sender As Object, e As EventArgs) Handles MyBase.VisibleChanged
        On Error GoTo ErrorHandler
        'Shows us only while our child window is in its normal (restored) state
        If Me.ChildForm Is Nothing = False And Me.ChildForm.WindowState = FormWindowState.Normal Then
            Me.Visible = Me.m_Visible
        Else
            Me.Visible = False
        End If
        Exit Sub

ErrorHandler:
        Call DealError(Err.Description & " @ frmOuter.FocusTimer_Tick")
        Resume Next
    End Sub

    Public Sub BrandingSetPicture(ByVal sName As String, ByVal pControl As Control, Optional ByVal bAllowResizing As Boolean = True, Optional ByVal bFlip As Boolean = False)
        On Error GoTo ErrorHandler
        Dim sizeImage As Bitmap
        sizeImage = libBranding.GetBrandingImage(sName)

        ' Position the control to the desired
        ' location for the Bitmap first.

        If libBranding.Branding IsNot Nothing Then
            ' Branding may override the position; if it does not, the control keeps its current
            ' Left and Top.
            pControl.Location = New Point( _
                libBranding.GetBrandingInteger(sName & "x", pControl.Left), _
                libBranding.Branding.GetInteger(sName & "y", pControl.Top))
            If pControl.Left < 0 Then
                ' A negative coordinate counts back from the parent's far edge: x = -40 in a 300
                ' pixel wide parent gives Left = 260.
                pControl.Left = pControl.Parent.Width + pControl.Left
            End If
            If pControl.Top < 0 Then
                pControl.Top = pControl.Parent.Height + pControl.Top
            End If
        End If
        ' With no image, the control may still have been moved, but its size and picture stay
        ' unchanged.
        If sizeImage Is Nothing Then Exit Sub

        If bFlip Then sizeImage.RotateFlip(RotateFlipType.RotateNoneFlipX)

        ' Resize the desired control to
        ' the bitmap size....
        If bAllowResizing Then pControl.Size = sizeImage.Size

        ' Labels and PictureBoxes get the image in their Image property, so it is not tiled; other
        ' controls get it as a background image.
        If TypeOf pControl Is Label Then
            CType(pControl, Label).Image = sizeImage
        ElseIf TypeOf pControl Is PictureBox Then
            CType(pControl, PictureBox).Image = sizeImage
        Else
            pControl.BackgroundImage = sizeImage
        End If

        Exit Sub

ErrorHandler:
        Call DealError(Err.Description & " @ basInterface.BrandingSetPicture")
        Resume Next
    End Sub

    Friend Sub btn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMenu.Click, btnMin.Click, btnMax.Click, btnClose.Click
        On Error GoTo ErrorHandler
        ' Dispatches on the upper-cased control name, so the buttons' Name values must match these
        ' cases.
        Select Case UCase(sender.name)
            Case "BTNMENU"
                gTrayMenu.TrayIcon.ContextMenuStrip.Show(Me.btnMenu, New Point(0, 15), ToolStripDropDownDirection.BelowRight)
            Case "BTNMIN"
                DoMinimize()
            Case "BTNMAX"
                DoMaximize()
            Case "BTNCLOSE"
                ' Restores a maximized window before closing or hiding, and DoEvents lets the
                ' restore messages run first.
                If m_Maximized = True Then DoMaximize()
                System.Windows.Forms.Application.DoEvents()
                ' The CloseAction setting decides between hiding to the tray with a hint and
                ' really closing; closing the skin also closes the child through
                ' frmOuter_FormClosed.
                If UCase(GetSetting("User\Interface\CloseAction", "CLOSE")) = "HIDE" Then
                    gTrayMenu.ShowHint("CloseHide", QT("The Phone window has been minimized to the tray. Double click here to show it again.", False, "", ""))
                    Me.WindowState = FormWindowState.Minimized
                    Me.Hide()
                Else
                    Me.Close()
                End If
        End Select

        Exit Sub

ErrorHandler:
        Call DealError(Err.Description & "  @  frmPhone.btn_Click")
        Resume Next
    End Sub

    Private Sub TopPanel_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TopPanel.MouseDown, labBranding.MouseDown
        On Error GoTo ErrorHandler
        Me.BringToFront()
        Win32.ReleaseCapture()
        Win32.SendMessage(Me.Handle, WM_NCLBUTTONDOWN, HTCAPTION, 0)
        Exit Sub

ErrorHandler:
        Call DealError(Err.Description & "  @  frmOuter.TopPanel_MouseDown")
        Resume Next
    End Sub

    Private Sub frmOuter_Load(sender As Object, e As EventArgs) Handles Me.Load
        On Error GoTo ErrorHandler
        ' The main phone window uses fixed caption button art; other child forms get the "Resize"
        ' button set and show their own title in the label.
        If ChildForm.Name = "frmPhone" Then

            ' Standard phone window
            BrandingSetPicture("MenuEnabled", btnMenu, True, False)
            BrandingSetPicture("MinimizeEnabled", btnMin, True, False)
            BrandingSetPicture("MaximizeEnabled", btnMax, True, False)
            BrandingSetPicture("CloseEnabled", btnClose, True, False)
            BrandingSetPicture("Marque", labBranding, False, False)

        Else

            ' Resizeable phonecall, softphone, etc
            labBranding.Text = ChildForm.Text
            labBranding.AutoSize = True
            labBranding.BackColor = libBranding.GetBrandingColor("PhoneLabelBackColor", labBranding.BackColor)
            labBranding.ForeColor = libBranding.GetBrandingColor("PhoneLabelForeColor", labBranding.ForeColor)

            BrandingSetPicture("FormCaption", labBranding, True, False)

            BrandingSetPicture("ResizeMenuEnabled", btnMenu, True, False)
            BrandingSetPicture("ResizeMinimizeEnabled", btnMin, True, False)
            BrandingSetPicture("ResizeMaximizeEnabled", btnMax, True, False)
            BrandingSetPicture("ResizeCloseEnabled", btnClose, True, False)

            m_mainPanel.Location = New Point( _
                libBranding.GetBrandingInteger("MainPanelX", m_mainPanel.Left), _
                libBranding.GetBrandingInteger("MainPanelY", m_mainPanel.Top))
            ' Each default works out to the panel's current size: a 280 pixel panel on a 300 pixel
            ' child gives a default of -20 for MainPanelR, and 300 - 20 = 280.
            m_mainPanel.Size = New Size( _
                ChildForm.Width + libBranding.GetBrandingInteger("MainPanelR", m_mainPanel.Right - ChildForm.Width - m_mainPanel.Left), _
                ChildForm.Height + libBranding.GetBrandingInteger("MainPanelB", m_mainPanel.Bottom - ChildForm.Height - m_mainPanel.Top))
        End If

        ' All four buttons share the branding transparent color as their background.
        btnMenu.BackColor = libBranding.GetBrandingColor("TransparentColor", Color.Magenta)
        btnMin.BackColor = btnMenu.BackColor
        btnMax.BackColor = btnMenu.BackColor
        btnClose.BackColor = btnMenu.BackColor

        ' The caption strip is made tall enough to hold the lowest of the label and the buttons.
        TopPanel.Height = Math.Max(Math.Max(btnMenu.Bottom, labBranding.Bottom), Math.Max(btnMin.Bottom, btnClose.Bottom))
        TopPanel.BringToFront()

        ' Runs the resize logic once to center the label and match the skin and child sizes now
        ' that the branding is applied.
        Form_Resize(Nothing, Nothing)

        Exit Sub

ErrorHandler:
        Call DealError(Err.Description & " @ frmOuter.Load")
        Resume Next
    End Sub

    Public Function DoMinimize() As Boolean
        On Error GoTo ErrorHandler
        If m_Maximized = True Then
            DoMaximize()
            ' Val reads only the leading number of the version string, so "6.2.9200.0" becomes 6.2
            ' and is compared to that threshold.
            If Val(System.Environment.OSVersion.Version.ToString & "") >= 6.2 Then
                ' On newer systems the minimize is posted to the child after the restore that
                ' DoMaximize posted, so both messages are handled in order.
                Win32.PostMessage(ChildForm.Handle.ToInt32, WM_SYSCOMMAND, SC_MINIMIZE, 0)
                Exit Function
            End If
        End If

        ChildForm.WindowState = FormWindowState.Minimized
        Exit Function

ErrorHandler:
        Call DealError(Err.Description & "  @  frmPhone.DoMinimize")
        Resume Next
    End Function

    Public Function DoMaximize() As Boolean
        On Error GoTo ErrorHandler

        'On Windows 8+ the form size is managed manually here, so the .NET
        'WindowState of the child form is not relied upon.
        Dim bReturnCode As Boolean = True
        Dim lStyle As UInt32 = Win32.GetWindowLong(Me.Handle.ToInt32(), GWL_STYLE)
        ' Static locals keep the bounds from before the maximize until the next call restores
        ' them; they are shared by all calls on this instance.
        Static pPoint As Point, pSize As Size

        If Val(System.Environment.OSVersion.Version.ToString & "") >= 6.2 Then 'OK, so Windows 8+
            If m_Maximized Then
                ' Restoring brings back the owner form, the transparent-key background, the label
                ' color and the branded panel layout, then posts a restore command to the child.
                ShowOwnerForm(ChildForm)
                ChildForm.BackColor = Color.Magenta
                labBranding.BackColor = libBranding.GetBrandingColor("PhoneLabelBackColor", labBranding.BackColor)
                m_Maximized = False
                m_mainPanel.Location = New Point( _
                    libBranding.GetBrandingInteger("MainPanelX", m_mainPanel.Left), _
                    libBranding.GetBrandingInteger("MainPanelY", m_mainPanel.Top))
                m_mainPanel.Size = New Size( _
                    ChildForm.Width + libBranding.GetBrandingInteger("MainPanelR", 0), _
                    ChildForm.Height + libBranding.GetBrandingInteger("MainPanelB", 0))

                Win32.PostMessage(ChildForm.Handle.ToInt32, WM_SYSCOMMAND, SC_RESTORE, 0)
            Else
                HideOwnerForm(ChildForm)
                pPoint = ChildForm.Location
                pSize = ChildForm.Size
                ' Maximize
                m_Maximized = True
                ' While maximized, the child gets a solid dark background, and the label and
                ' buttons get the same color so the caption blends in.
                ChildForm.BackColor = System.Drawing.Color.FromArgb(255, 37, 37, 61)
                labBranding.BackColor = ChildForm.BackColor
                m_mainPanel.Left = 2
                ' The panel fills the child's width, less a 2 pixel left margin, and reaches down
                ' to the bottom of the skin.
                m_mainPanel.Size = New Size(ChildForm.Width - 2, Me.Height - m_mainPanel.Top)
                Win32.PostMessage(ChildForm.Handle.ToInt32, WM_SYSCOMMAND, SC_MAXIMIZE, 0)
            End If

            ' Buttons follow the child's current background, which is magenta after a restore and
            ' dark after a maximize.
            btnMenu.BackColor = ChildForm.BackColor
            btnMin.BackColor = ChildForm.BackColor
            btnMax.BackColor = ChildForm.BackColor
            btnClose.BackColor = ChildForm.BackColor

            Return bReturnCode
        End If

        If m_Maximized Then
            Me.WindowState = FormWindowState.Normal
            m_Maximized = False
            Me.Location = pPoint
            Me.Size = pSize
        Else
            pPoint = Me.Location
            pSize = Me.Size
            m_Maximized = True
            ' On older systems "maximize" docks the skin at the right edge of the primary working
            ' area at full height: in a 1920 by 1040 area a 300 pixel wide skin goes to Left 1620,
            ' Top 0, Height 1040.
            Me.Top = 0
            Me.Height = Screen.PrimaryScreen.WorkingArea.Height
            Me.Left = Screen.PrimaryScreen.WorkingArea.Width - Me.Width
        End If

        Return bReturnCode

ErrorHandler:
        Call DealError(Err.Description & "  @  frmPhone.DoMaximize")
        Resume Next
    End Function
End Class
