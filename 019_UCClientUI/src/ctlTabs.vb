' Owner-drawn tab strip that paints its own tab backgrounds, icons and captions, and lets a tab be
' dragged onto a control of this type. OnPaint takes effect because the handle-creation hook turns
' on user painting. It draws each unselected tab with an image background, then draws the selected
' tab last with a white face and accent lines. The mouse handlers start a drag whose text payload
' has the form TAB:NAME:INDEX. DragOver accepts only that prefix, and DragDrop splits the payload
' and raises DragComplete. Each handler sends errors to DealError and resumes at the next
' statement.
Option Explicit On
Option Strict On

Imports GlobalHook
Imports System.Drawing.Drawing2D

Public Class ctlTabs
    Inherits TabControl

    ''' <summary>
    ''' sFrom is the upper-cased name of the control where the drag began, iIndex is that control's
    ''' selected index, and sTo is the upper-cased name of the control that took the drop.
    ''' </summary>
    Public Delegate Sub DragCompleteEventHandler(ByVal sFrom As String, ByVal iIndex As Integer, ByVal sTo As String)
    Private Declare Function SetWindowTheme Lib "uxtheme.dll" (ByVal hWnd As IntPtr, ByVal appname As String, ByVal idlist As String) As Int32

    ''' <summary>
    ''' Set once a drag has begun, so later moves in the same press start no second drag; cleared
    ''' when a move arrives without the left button held.
    ''' </summary>
    Private m_Dragging As Boolean
    ''' <summary>
    ''' Position of the last mouse press; MouseMove measures the drag threshold from this point.
    ''' </summary>
    Private m_DragStart As Point
    Public Event DragComplete As DragCompleteEventHandler

    Public TabBackGround As System.Drawing.Image
    Private m_TabBack As SolidBrush
    Private orangepen As Pen
    Private graypen As Pen
    Private shadowpen As Pen

    ''' <summary>
    ''' The background brush and the pens OnPaint draws the selected tab with: an orange accent,
    ''' a gray border and a light shadow.
    ''' </summary>
    Public Sub New()
        m_TabBack = New SolidBrush(SystemColors.Control)
        orangepen = New Pen(Color.Orange)
        graypen = New Pen(Color.Gray)
        shadowpen = New Pen(Color.LightGray)
    End Sub

    Public Sub Translate()
        On Error GoTo PROC_ERR

        Call UCClientUi.Translate(Me)

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description & "  @  ctlTabs.Translate")
        Resume Next

    End Sub

    Public Property TabBackColor() As System.Drawing.Color
        Get
            Return Me.m_TabBack.Color
        End Get
        Set(ByVal Value As System.Drawing.Color)
            ' The control owns the brush, so the old one is disposed before it is replaced.
            Me.m_TabBack.Dispose()
            Me.m_TabBack = New SolidBrush(Value)
        End Set
    End Property

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        On Error GoTo PROC_ERR

        Dim iLeft As Integer

        Dim u As Integer
        Dim rTab As Drawing.Rectangle
        Dim lIndex As Integer
        Dim obmp As Bitmap

        Dim oSF As New StringFormat
        Dim g As Graphics = e.Graphics

        g.FillRectangle(m_TabBack, e.ClipRectangle)

        ' Tabs on the left keep their captions anchored top-left, while top or bottom tabs centre
        ' them.
        If Me.Alignment = TabAlignment.Left Then
            oSF.Alignment = StringAlignment.Near
            oSF.LineAlignment = StringAlignment.Near
        Else
            oSF.Alignment = StringAlignment.Center
            oSF.LineAlignment = StringAlignment.Center
        End If


        ' With no tabs only the background fill is done, since GetTabRect(0) below would have no
        ' tab to measure.
        If TabCount = 0 Then oSF.Dispose() : Return

        iLeft = 0
        g.FillRectangle(m_TabBack, New Drawing.Rectangle(iLeft, GetTabRect(0).Top - 2, Width, GetTabRect(0).Bottom + 2))

        rTab = Me.GetTabRect(0)


        lIndex = 0

        ' Runs TabCount + 1 times. Passes 0 to TabCount - 1 draw each tab in order, and the extra
        ' pass redraws the selected tab, so its widened borders land on top of its neighbours.
        For u = 0 To TabCount
            If u = TabCount Then
                lIndex = Me.SelectedIndex
                ' With nothing selected, the first tab is selected here so the final pass has a
                ' tab to highlight.
                If lIndex = -1 Then
                    lIndex = 0
                    Me.SelectedIndex = lIndex
                End If
            Else
                lIndex = u
            End If

            rTab = Me.GetTabRect(lIndex)
            If Me.Alignment = Windows.Forms.TabAlignment.Left Then
                ' Left-aligned tabs are widened one pixel to the left, and other tabs gain one
                ' pixel of height, so each face covers the native edge.
                rTab = New Drawing.Rectangle(rTab.Left - 1, rTab.Top, rTab.Width + 1, rTab.Height)
            Else
                rTab.Height += 1
            End If
            ' A tab whose rectangle has zero width gets no face, icon or caption.
            If rTab.Width <> 0 Then
                ' On a normal pass the selected tab skips its background and only gets its icon
                ' and caption. The extra pass never equals SelectedIndex, so it always draws the
                ' highlighted face.
                If Not Me.SelectedIndex = u Then
                    If u = TabCount Then
                        If Me.Alignment = Windows.Forms.TabAlignment.Left Then
                            g.FillRectangle(Brushes.White, rTab)
                            g.DrawLine(Me.orangepen, rTab.Left, rTab.Top, rTab.Left, rTab.Bottom - 1)
                            g.DrawLine(Me.orangepen, rTab.Left + 1, rTab.Top - 1, rTab.Left + 1, rTab.Bottom)
                            g.DrawLine(Me.graypen, rTab.Left + 2, rTab.Top - 1, rTab.Right - 1, rTab.Top - 1)
                            g.DrawLine(Me.graypen, rTab.Left + 2, rTab.Bottom, rTab.Right - 1, rTab.Bottom)
                            g.DrawLine(Me.shadowpen, rTab.Left + 2, rTab.Top - 2, rTab.Right - 1, rTab.Top - 2)
                            g.DrawLine(Me.shadowpen, rTab.Left + 2, rTab.Bottom + 1, rTab.Right - 1, rTab.Bottom + 1)
                            g.DrawLine(Me.graypen, rTab.Right - 1, 0, rTab.Right - 1, rTab.Top - 1)
                            g.DrawLine(Me.graypen, rTab.Right - 1, rTab.Bottom, rTab.Right - 1, Me.Bottom)
                        Else
                            g.FillRectangle(Brushes.White, rTab)
                            g.DrawRectangle(Pens.LightBlue, New Drawing.Rectangle(rTab.X, rTab.Y - 1, rTab.Width, rTab.Height + 2))
                            g.DrawLine(Pens.White, rTab.X + 1, rTab.Height + 2, rTab.X + rTab.Width - 1, rTab.Height + 2)
                        End If
                    Else
                        ' Non-selected tabs get the resource image stretched to the tab rectangle,
                        ' with a light blue outline.
                        Dim oBack As Image = My.Resources.TabBackground
                        g.DrawImage(oBack, rTab)
                        oBack.Dispose()
                        g.DrawRectangle(Pens.LightBlue, rTab)
                    End If
                End If

                ' The tab's Tag, as a string, selects the branding image. When none is returned,
                ' the tab shows only its caption.
                obmp = CType(libBranding.GetBrandingImage(CStr(Me.TabPages(lIndex).Tag)), Bitmap)
                If Not obmp Is Nothing Then
                    g.DrawImage(obmp, rTab.Left + 4, rTab.Top + 6, 16, 16)
                End If

                ' The text starts 22 pixels from the tab's left edge, which clears the 16-pixel icon
                ' drawn at Left + 4.
                rTab = New Drawing.Rectangle(rTab.Left + 22, rTab.Y + 7, rTab.Width - 8, rTab.Height - 8)
                g.DrawString((Me.TabPages(lIndex)).Text, Me.Font, Brushes.Black, rTab, oSF)
            End If
        Next

        oSF.Dispose()

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description & "  @  ctlTabs.OnPaint")
        Resume Next

    End Sub


    Protected Overrides Sub OnHandleCreated(ByVal e As System.EventArgs)
        MyBase.OnHandleCreated(e)

        Me.SetStyle(ControlStyles.UserPaint, True)
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)

    End Sub


    ''' <summary>
    ''' DragDrop is raised only when DragOver has set an effect other than None.
    ''' </summary>
    Private Sub ctlTabs_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragDrop
        On Error GoTo PROC_ERR

        Dim sData As String

        If Not e.Data.GetDataPresent(DataFormats.Text) Then Exit Sub
        sData = CStr(e.Data.GetData(DataFormats.Text, True))
        If Not Strings.Left(sData, 4) = "TAB:" Then Exit Sub

        sData = Mid(sData, 5)

        ' For TAB:LEFT:3 the remainder LEFT:3 gives sFrom LEFT and iIndex 3. The colon appended
        ' before each InStr makes a payload without a colon yield the whole remainder as sFrom and
        ' an index of Val("") = 0.
        RaiseEvent DragComplete(Strings.Left(sData, InStr(sData & ":", ":") - 1), CInt(Val(Mid(sData, InStr(sData & ":", ":") + 1))), Me.Name.ToUpper)

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description & "  @  ctlTabs_MouseMove")
        Resume Next

    End Sub

    Friend Sub ctlTabs_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragOver
        On Error GoTo PROC_ERR

        Dim sData As String

        If Not e.Data.GetDataPresent(DataFormats.Text) Then Exit Sub
        sData = CStr(e.Data.GetData(DataFormats.Text, True))
        If Not Strings.Left(sData, 4) = "TAB:" Then Exit Sub

        ' Only text that starts with TAB: gets the Move effect. Other data leaves the effect as it
        ' was.
        e.Effect = DragDropEffects.Move

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description & "  @  ctlTabs_MouseMove")
        Resume Next

    End Sub

    Private Sub ctlTabs_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        On Error GoTo PROC_ERR

        Me.m_DragStart = e.Location

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description & "  @  ctlTabs_MouseDown")
        Resume Next

    End Sub


    Private Sub ctlTabs_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        On Error GoTo PROC_ERR

        If e.Button <> Windows.Forms.MouseButtons.Left Then Me.m_Dragging = False : Exit Sub

        If Me.m_Dragging Then Exit Sub

        ' The drag starts only after the pointer moves more than 10 pixels on either axis from the
        ' press point. It carries the selected tab's index, not the tab under the pointer.
        If Math.Abs(Me.m_DragStart.X - e.Location.X) > 10 Or Math.Abs(Me.m_DragStart.Y - e.Location.Y) > 10 Then
            Me.m_Dragging = True
            Me.DoDragDrop("TAB:" & Me.Name.ToUpper & ":" & CStr(Me.SelectedIndex), DragDropEffects.Move Or DragDropEffects.Scroll)

        End If

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description & "  @  ctlTabs_MouseMove")
        Resume Next


    End Sub

End Class
