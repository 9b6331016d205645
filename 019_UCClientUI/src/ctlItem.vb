''' <summary>
''' A clickable item control that shows a caption label and a picture, and reports clicks to the
''' form it sits on. Clicks on the control, its label or its picture all go to the parent form's
''' late-bound ItemClick with the control's Tag. Mouse move puts hover images on the control and its
''' side pictures, and mouse leave removes them again. The m_Hover flag makes sure the images are
''' set once per hover and disposed only after being set. Setting RightToLeft to Yes mirrors the
''' label and picture positions.
''' </summary>
Public Class ctlItem
    Public Shared FirstItem As ctlItem = Nothing
    ''' <summary>
    ''' The caption lives on the inner Label, so the base control's own text is never used.
    ''' </summary>
    Public Overrides Property Text() As String
        Get
            Return Label.Text
        End Get
        Set(ByVal value As String)
            Label.Text = value
        End Set
    End Property
    Public Overrides Property RightToLeft() As System.Windows.Forms.RightToLeft
        Get
            Return MyBase.RightToLeft
        End Get
        Set(ByVal value As System.Windows.Forms.RightToLeft)
            MyBase.RightToLeft = value
            If value = System.Windows.Forms.RightToLeft.Yes Then
                ' Mirrors around the control's width: with Width 200, Label.Left 40 and
                ' Label.Width 100, the new Left is 200 - 140 = 60. Values other than Yes leave all
                ' positions unchanged.
                Label.Left = Me.Width - (Label.Left + Label.Width)
                Label.RightToLeft = value
                Pic.Left = Me.Width - (Pic.Left + Pic.Width)
                Pic.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
            End If
        End Set
    End Property
    Private m_Picture As String
    Property PictureName() As String
        Get
            Return m_Picture
        End Get
        Set(ByVal value As String)
            m_Picture = value
            ' Spaces are removed before the resource lookup, so "Call Log" looks up "CallLog".
            Pic.Image = Resources.GetPicture(Replace(value, " ", ""))
        End Set
    End Property
    Private Sub Item_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseClick, Label.MouseClick, Pic.MouseClick
        ' Any runtime error is reported with the method name, and execution then resumes at the
        ' statement after the failing one.
        On Error GoTo L0 : GoTo L1
L0:     Common.DealError(Err.Description & "  @  ctlItem.Item_MouseClick") : Resume Next
' Ctrl-clicking an item whose Tag starts with "CRM:" sends "BETA" plus the tag, for example
' "BETACRM:x". The parent form must expose ItemClick(tag, item), because the call is resolved at
' run time.
L1:     If Mid(Me.Tag, 1, 4) = "CRM:" AndAlso My.Computer.Keyboard.CtrlKeyDown Then
            CObj(Me.ParentForm).ItemClick("BETA" & Me.Tag, Me)
        Else
            CObj(Me.ParentForm).ItemClick(Me.Tag, Me)
        End If
    End Sub
    ''' <summary>
    ''' True only while the hover images from MouseMove are set.
    ''' </summary>
    Private m_Hover As Boolean = False
    Private Sub Item_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseLeave, Label.MouseLeave, Pic.MouseLeave
        Dim oldBack As System.Drawing.Image = Nothing
        Dim oldL As System.Drawing.Image = Nothing
        Dim oldR As System.Drawing.Image = Nothing
        On Error GoTo L0 : GoTo L1
L0:     Common.DealError(Err.Description & "  @  ctlItem.Item_MouseLeave") : Resume Next
' Old images are captured only when MouseMove set them, so only those images get disposed.
L1:     If m_Hover Then
            oldBack = Me.BackgroundImage
            oldL = picL.Image
            oldR = picR.Image
        End If
        ' The images are detached before being disposed, so no control keeps showing a disposed
        ' image.
        Me.BackgroundImage = Nothing
        picL.Image = Nothing
        picR.Image = Nothing
        m_Hover = False
        If oldBack IsNot Nothing Then oldBack.Dispose()
        If oldL IsNot Nothing Then oldL.Dispose()
        If oldR IsNot Nothing Then oldR.Dispose()
    End Sub
    Private Sub Item_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove, Label.MouseMove, Pic.MouseMove
        On Error GoTo L0 : GoTo L1
L0:     Common.DealError(Err.Description & "  @  ctlItem.Item_MouseMove") : Resume Next
' The images are already set, so repeated moves don't reload them.
L1:     If m_Hover Then Exit Sub
        Me.BackgroundImage = My.Resources.Item
        picL.Image = My.Resources.ItemL
        picR.Image = My.Resources.ItemR
        m_Hover = True
    End Sub
End Class
