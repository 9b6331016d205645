' Draws a skinned button from three border images, with a picture and a caption layered on
' Border2. Its five visual parts share one set of mouse handlers that swap the picture between
' normal, hover and pressed images. A click on any part raises an action keyed by the control's
' Tag. ForeColor and Text are forwarded to the inner label, so the base control's own values are
' bypassed.
Imports System.Windows.Forms

Public Class ctlCustomButton
    Private m_Index As Integer

    Public Overrides Property ForeColor() As System.Drawing.Color
        Get
            Return Label.ForeColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            Label.ForeColor = value
        End Set
    End Property

    Public Overrides Property Text() As String
        Get
            Return Label.Text
        End Get
        Set(ByVal value As String)
            Label.Text = value
        End Set
    End Property

    Public Property Index() As Integer
        Get
            Return m_Index
        End Get
        Set(ByVal value As Integer)
            m_Index = value
        End Set
    End Property

    Public Configuration As UCClient.dbPacket = Nothing

    ''' <summary>
    ''' Passes Tag, not Index or Configuration, as the action key, with Nothing as the second
    ''' argument.
    ''' </summary>
    Private Sub Picture_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Label.Click, Picture.Click, Border1.Click, Border2.Click, Border3.Click
        On Error GoTo DealError
ResumeOps:

        RaiseAction(Me.Tag, Nothing)

        Exit Sub
DealError:
        DealError(Err.Description & "  @  Picture_Click")
        Resume Next
    End Sub

    Private Sub Picture_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Label.MouseDown, Picture.MouseDown, Border1.MouseDown, Border2.MouseDown, Border3.MouseDown
        On Error GoTo DealError
ResumeOps:
        ' Pressed look; MouseUp goes back to hover rather than normal because the pointer is still
        ' over the button.
        Picture.Image = My.Resources.SilverClick
        Exit Sub
DealError:
        DealError(Err.Description & "  @  Picture_MouseDown")
        Resume Next
    End Sub
    Private Sub Picture_Mousemove(ByVal sender As Object, ByVal e As System.EventArgs) Handles Label.MouseMove, Picture.MouseMove, Border1.MouseMove, Border2.MouseMove, Border3.MouseMove
        On Error GoTo DealError
ResumeOps:
        ' Fires on every move over any part, so the hover image is reapplied repeatedly.
        Picture.Image = My.Resources.SilverHover
        Exit Sub
DealError:
        DealError(Err.Description & "  @  Picture_Mousemove")
        Resume Next
    End Sub
    Private Sub Picture_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Label.MouseLeave, Picture.MouseLeave, Border1.MouseLeave, Border2.MouseLeave, Border3.MouseLeave
        On Error GoTo DealError
ResumeOps:
        Picture.Image = My.Resources.Silver
        Exit Sub
DealError:
        DealError(Err.Description & "  @  Picture_MouseLeave")
        Resume Next
    End Sub
    Private Sub Picture_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Label.MouseUp, Picture.MouseUp, Border1.MouseUp, Border2.MouseUp, Border3.MouseUp
        On Error GoTo DealError
ResumeOps:
        Picture.Image = My.Resources.SilverHover
        Exit Sub
DealError:
        DealError(Err.Description & "  @  Picture_MouseUp")
        Resume Next
    End Sub

    Private Sub ctlCustomButton_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error GoTo DealError
ResumeOps:
        ' Border images are fetched by name from libBranding each time the control loads.
        Border1.Image = libBranding.GetBrandingImage("silverborder1")
        Border2.Image = libBranding.GetBrandingImage("silverborder2")
        Border3.Image = libBranding.GetBrandingImage("silverborder3")

        ' Move into borders to support RTL...
        Picture.Parent = Border2
        ' After reparenting, Picture and Label positions are measured from Border2's origin, and
        ' both draw on top of it.
        Label.Parent = Border2

        Exit Sub
DealError:
        DealError(Err.Description & "  @  Picture_MouseUp")
        Resume Next
    End Sub

End Class
