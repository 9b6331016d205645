' Hosts a collapsible configuration section: a caption label and a toggle picture on top, with one
' editor control placed below. SetConfigControl takes in the editor, sizes the panel around it,
' translates it and loads its values from a dbPacket. Expand, Collapse and clicks on the picture
' flip Expanded, swap the open/close image and call ResizeHeight, which recomputes the height and
' raises ExpandCollapse so the owner can lay out again. The RightToLeft override mirrors the
' caption and picture, remembering the left-to-right layout the first time it switches to Yes.
Imports UCClient
Imports System.Windows.Forms

<System.ComponentModel.Designer("System.Windows.Forms.Design.ParentControlDesigner, System.Design")> _
Public Class ctlConfigPanel
    Public Expanded As Boolean = True
    Public Event ExpandCollapse()
    ''' <summary>
    ''' Set once the left-to-right positions below have been captured; only then can the RightToLeft
    ''' setter restore them.
    ''' </summary>
    Private bLtrSaved As Boolean = False
    Private iLabelLeft As Integer
    Private iPicRight As Integer

    Public Sub SetConfigControl(ByVal sSection As String, ByVal ctl As Control, ByVal xConfig As dbPacket)
        ' Each routine here reports an error through DealError, tagged with its location, and then
        ' resumes at the statement after the one that failed.
        On Error GoTo DealError
ResumeOps:
        Label.Text = sSection

        ctl.Parent = Me
        ctl.Location = New Point(7, 38)
        Visible = True
        ctl.Visible = True
        ' The child spans the panel minus margins: a 300-wide panel gives a 281-wide control, and
        ' a 100-high control makes the panel 154 high (38 above plus 16 below).
        ctl.Width = Me.Width - 19
        Size = New Size(Width, ctl.Height + 54)
        Anchor = AnchorStyles.Left Or AnchorStyles.Top Or AnchorStyles.Right
        ctl.Anchor = AnchorStyles.Left Or AnchorStyles.Top Or AnchorStyles.Right
        Visible = True
        ctl.Visible = True
        AddHandler ctl.Resize, AddressOf ctl_Resize

        gTranslate.TranslateComponent(ctl)

        ' Late-bound call, so the control must expose a setValues method that accepts the
        ' dbPacket.
        CObj(ctl).setValues(xConfig)
        Exit Sub
DealError:
        DealError(Err.Description & " @ ctlPanel.SetConfigControl")
        Resume Next
    End Sub
    Private Sub ctl_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        On Error GoTo DealError
ResumeOps:
        ' Any nonzero enum value counts here, so Inherit as well as Yes pins the picture to the
        ' left.
        If CInt(Me.RightToLeft) Then
            Pic.Left = 4
        End If
        Exit Sub
DealError:
        DealError(Err.Description & " @ ctlPanel.ctl_Resize")
        Resume Next
    End Sub

    Public Sub Initialize(ByVal sCaption As String)
        On Error GoTo DealError
ResumeOps:
        Initialize(sCaption, True)
        Exit Sub
DealError:
        DealError(Err.Description & " @ ctlPanel.Initialize")
        Resume Next
    End Sub

    Public Sub Initialize(ByVal sCaption As String, ByVal bExpanded As Boolean)
        On Error GoTo DealError
ResumeOps:
        lblGap.Visible = True
        lblGap.SendToBack()
        HLabel.SendToBack()

        Label.Text = QT(sCaption, False, "", "")
        Pic.Visible = True
        Pic.Image = IIf(bExpanded, My.Resources.PanelClose, My.Resources.PanelOpen)
        Expanded = bExpanded

        ' Set RTL and Resize...
        Me.RightToLeft = Me.RightToLeft
        ' Runs after the RightToLeft self-assignment above, which re-applies the overridden setter
        ' so the caption and picture are in place before the height is measured.
        ResizeHeight()
        Exit Sub
DealError:
        DealError(Err.Description & " @ ctlPanel.Initialize")
        Resume Next
    End Sub
    Public Sub ResizeHeight()
        On Error GoTo DealError
ResumeOps:
        Dim ctl As Control
        Dim iBottom As Integer = 0

        If Not (Expanded) Then
            Me.Height = 30
        Else
            For Each ctl In Me.Controls
                If ctl.Bottom > iBottom Then
                    iBottom = ctl.Bottom
                End If
            Next ctl

            ' The height hugs the lowest child plus 10, so children ending at 30 and 154 give 164;
            ' ExpandCollapse is raised after either branch.
            Me.Height = iBottom + 10
        End If

        RaiseEvent ExpandCollapse()

        Exit Sub
DealError:
        DealError(Err.Description & " @ ctlPanel.ResizeHeight")
        Resume Next
    End Sub

    Private Sub lblPic_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Pic.Click
        On Error GoTo DealError
ResumeOps:
        Expanded = Not (Expanded)
        If Expanded Then
            Pic.Image = My.Resources.PanelClose
        Else
            Pic.Image = My.Resources.PanelOpen
        End If
        ResizeHeight()
        Exit Sub
DealError:
        DealError(Err.Description & " @ ctlPanel.lblPic_Click")
        Resume Next
    End Sub

    Public Sub Expand()
        On Error GoTo DealError
ResumeOps:
        Expanded = True
        Pic.Image = My.Resources.PanelClose
        ResizeHeight()
        Exit Sub
DealError:
        DealError(Err.Description & " @ ctlPanel.Expand")
        Resume Next
    End Sub
    Public Sub Collapse()
        On Error GoTo DealError
ResumeOps:
        Expanded = False
        Pic.Image = My.Resources.PanelOpen
        ResizeHeight()
        Exit Sub
DealError:
        DealError(Err.Description & " @ ctlPanel.Collapse")
        Resume Next
    End Sub

    Public Overrides Property RightToLeft() As System.Windows.Forms.RightToLeft
        Get
            ' Return the property...
            Return MyBase.RightToLeft
        End Get
        Set(ByVal value As System.Windows.Forms.RightToLeft)
            If value = System.Windows.Forms.RightToLeft.Yes Then
                If Not bLtrSaved Then
                    iLabelLeft = Label.Left
                    ' Stores the distance from the right edge rather than Left, so a restore at a
                    ' new width keeps the picture right-anchored: Left 270 at width 300 saves 30,
                    ' and at width 400 it returns to 370.
                    iPicRight = Me.Width - Pic.Left
                    bLtrSaved = True
                End If
                ' Right-aligns the caption 5 pixels from the edge, so width 300 and label width 80
                ' give Left 215.
                Label.Left = Me.Width - Label.Width - 5
                Label.RightToLeft = value
                Pic.Left = 4
            ElseIf bLtrSaved Then
                Label.Left = iLabelLeft
                Label.RightToLeft = value
                Pic.Left = Me.Width - iPicRight
            End If

            MyBase.RightToLeft = value
        End Set
    End Property

End Class
