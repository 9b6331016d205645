' A picture box that swaps its image as the mouse and the enabled state change, fetching each
' image from Resources by a base name plus a state suffix. The property setter and every event
' handler pass a state word to SetPicture, which builds the key, falls back to simpler states and
' assigns Image. Errors in these routines go to Common.DealError, and running then resumes at the
' next statement.
#Region "Imports"

Imports System
Imports System.Resources
Imports System.Drawing
Imports System.Windows.Forms

#End Region

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Public Class ctlRollover
    Inherits PictureBox

    '*********************************************************************
    '
    ' ctlRollover
    '
    ' Derives from the MS PictureBox control and adds only the RolloverImage
    ' property
    '
    '*********************************************************************

#Region "Properties"

    ''' <summary>
    ''' Base resource name; each state word is appended to it, so "btnSave" gives keys such as
    ''' "btnSaveHover".
    ''' </summary>
    Private m_RolloverImage As String

    Public Property RolloverImage() As String
        Set(ByVal value As String)
            m_RolloverImage = value
            ' Loads the picture straight away so it matches the current enabled state.
            SetPicture(IIf(Me.Enabled, "Enabled", "Disabled"))
        End Set
        Get
            RolloverImage = m_RolloverImage
        End Get
    End Property

#End Region

#Region "Event Handlers"

    ''' <summary>
    ''' Also handles VisibleChanged, so showing the control again resets any hover or click image.
    ''' </summary>
    Private Sub ctlRollover_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.EnabledChanged, Me.VisibleChanged
        On Error GoTo ErrorHandler
        GoTo EndRoutine

ErrorHandler:
        Common.DealError(Err.Description & " @ ctlRollover_EnabledChanged")
        Resume Next

EndRoutine:
        SetPicture(IIf(Me.Enabled, "Enabled", "Disabled"))
    End Sub

    Private Sub ctlRollover_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        On Error GoTo ErrorHandler
        GoTo EndRoutine

ErrorHandler:
        Common.DealError(Err.Description & " @ ctlRollover_MouseDown")
        Resume Next

EndRoutine:
        ' A disabled control keeps its "Disabled" image and ignores presses.
        If Not Me.Enabled Then Exit Sub

        SetPicture("Click")
    End Sub

    Private Sub ctlRollover_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseEnter
        On Error GoTo ErrorHandler
        GoTo EndRoutine

ErrorHandler:
        Common.DealError(Err.Description & " @ ctlRollover_MouseEnter")
        Resume Next

EndRoutine:
        If Not Me.Enabled Then Exit Sub

        SetPicture("Hover")
    End Sub

    Private Sub ctlRollover_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseLeave
        On Error GoTo ErrorHandler
        GoTo EndRoutine

ErrorHandler:
        Common.DealError(Err.Description & " @ ctlRollover_MouseLeave")
        Resume Next

EndRoutine:
        SetPicture(IIf(Me.Enabled, "Enabled", "Disabled"))
    End Sub

    Private Sub ctlRollover_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        On Error GoTo ErrorHandler
        GoTo EndRoutine

ErrorHandler:
        Common.DealError(Err.Description & " @ ctlRollover_MouseUp")
        Resume Next

EndRoutine:
        ' The pointer is still over the control after release, so it goes back to Hover, not
        ' Enabled.
        SetPicture(IIf(Me.Enabled, "Hover", "Disabled"))
    End Sub

#End Region

#Region "Private Methods"
    ''' <summary>
    ''' For a base of "btnSave", "Click" tries btnSaveClick, then btnSaveHover, then btnSaveEnabled.
    ''' "Disabled" tries btnSaveDisabled, then btnSaveEnabled.
    ''' </summary>
    Private Sub SetPicture(ByVal sText As String)
        On Error GoTo ErrorHandler
        GoTo EndRoutine

ErrorHandler:
        Common.DealError(Err.Description & " @ SetPicture")
        Resume Next

EndRoutine:
        Dim retImage As Image = Resources.GetPicture(m_RolloverImage + sText)

        ' If we could not get a rollover, we probably don't have a disabled image.
        ' Try for a hover.  If there's not one, get the enabled image
        If retImage Is Nothing Then
            Select Case UCase(sText)
                Case "CLICK"
                    retImage = Resources.GetPicture(m_RolloverImage + "Hover")
                Case "HOVER"
                    retImage = Resources.GetPicture(m_RolloverImage + "Enabled")
            End Select
        End If

        ' This last fallback covers "Disabled" and "Enabled", which the Select above does not
        ' handle.
        If retImage Is Nothing Then
            retImage = Resources.GetPicture(m_RolloverImage + "Enabled")
        End If

        ' If even the Enabled image is missing, Image becomes Nothing and the control draws blank.
        Image = retImage

    End Sub
#End Region

    ''' <summary>
    ''' No image is loaded here; one appears only when RolloverImage is set or a state event fires.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        m_RolloverImage = ""

        ' Default cursor should always be Hand for clickable objects
        Me.Cursor = Cursors.Hand
    End Sub
End Class
