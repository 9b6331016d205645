''' <summary>
''' A clickable tile made of a picture and a label; a click on any of its parts reports its Tag to
''' gfrmMain.ItemClick. Text maps onto the label, and PictureName loads the image through
''' GetPicture. Hovering shows a highlight background with left and right edge images. These are
''' built on the first mouse move and disposed on leave, and m_Hover keeps them from being rebuilt
''' on every move.
''' </summary>
Public Class ctlItem
    Private m_Picture As String
    Public Overrides Property Text() As String
        Get
            Return Label.Text
        End Get
        Set(ByVal value As String)
            Label.Text = value
        End Set
    End Property
    Public Property PictureName() As String
        Get
            Return m_Picture
        End Get
        Set(ByVal value As String)
            m_Picture = value
            ' An empty name leaves the picture blank, because GetPicture returns Nothing for it.
            Pic.Image = GetPicture(value)
        End Set
    End Property
    Private Sub Item_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Pic.MouseClick, Label.MouseClick, Me.MouseClick
        On Error GoTo ErrHandler
        gfrmMain.ItemClick(Tag)
        Exit Sub
ErrHandler:
        Common.DealError(Err.Description & "  @  ctlItem.Item_MouseClick")
        Resume Next
    End Sub
    Private Sub Item_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Pic.MouseLeave, Label.MouseLeave, Me.MouseLeave
        On Error GoTo ErrHandler
        ' Each My.Resources access creates a new bitmap, so this control owns the highlight images
        ' and frees them here before clearing them.
        If BackgroundImage IsNot Nothing Then BackgroundImage.Dispose()
        BackgroundImage = Nothing
        If picL.Image IsNot Nothing Then picL.Image.Dispose()
        picL.Image = Nothing
        If picR.Image IsNot Nothing Then picR.Image.Dispose()
        picR.Image = Nothing
        m_Hover = False
        Exit Sub
ErrHandler:
        Common.DealError(Err.Description & "  @  ctlItem.Item_MouseLeave")
        Resume Next
    End Sub
    Private m_Hover As Boolean = False
    Private Sub Item_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Pic.MouseMove, Label.MouseMove, Me.MouseMove
        On Error GoTo ErrHandler
        If m_Hover Then Return
        BackgroundImage = My.Resources.Item
        picL.Image = My.Resources.ItemL
        picR.Image = My.Resources.ItemR
        m_Hover = True
        Exit Sub
ErrHandler:
        Common.DealError(Err.Description & "  @  ctlItem.Item_MouseMove")
        Resume Next
    End Sub

End Class
