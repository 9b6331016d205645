' A Button subclass whose Style property drives both its look and its drawing. Assigning Style
' stores the value and immediately calls StyleChange, which sets appearance properties for that
' style. OnPaint reads the same field to pick a custom drawing path or defer to the base Button.
' Description is only drawn in Menu style on a tall enough button. In both methods an error is
' passed to DealError and execution resumes at the next statement.
Imports System.Windows.Forms

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Public Class ctlButton
    Inherits System.Windows.Forms.Button

    ''' <summary>
    ''' StyleChange has no case for Normal, so switching back to Normal leaves the appearance set by
    ''' an earlier style in place, while OnPaint falls through to base painting.
    ''' </summary>
    Public Enum ButtonStyles
        Normal = 0
        Menu = 1
        Flat = 2
        BannerLeft = 3
        BannerCenter = 4
        BannerRight = 5
    End Enum

    'Shared Properties
    Private m_Description As String = ""
    ''' <summary>
    ''' The field initializer does not call StyleChange, so a new button keeps its base appearance
    ''' until Style is assigned.
    ''' </summary>
    Private m_Style As ButtonStyles = ButtonStyles.Normal

    Public Property Description As String
        Get
            ' Description is stored only; OnPaint renders it in Menu style when Height is over 35.
            Return m_Description
        End Get
        Set(value As String)
            m_Description = value
        End Set
    End Property

    Public Property Style As ButtonStyles
        Get
            Return m_Style
        End Get
        Set(value As ButtonStyles)
            ' The field must be set before StyleChange runs because StyleChange selects its case
            ' from m_Style; assigning the same style again re-applies the properties.
            m_Style = value
            StyleChange()
        End Set
    End Property

    'Initialize properties based on style
    Sub StyleChange()
        ' With Resume Next, one failing property assignment is reported and the remaining
        ' assignments still run.
        On Error GoTo errorhandler

        Select Case m_Style
            Case ButtonStyles.Menu
                BackColor = Color.Transparent
                FlatAppearance.BorderColor = Color.FromArgb(10, 0, 0, 0)
                FlatAppearance.BorderSize = 0
                FlatStyle = Windows.Forms.FlatStyle.Flat
                ImageAlign = Drawing.ContentAlignment.TopLeft
                TextAlign = Drawing.ContentAlignment.TopCenter
                TextImageRelation = Windows.Forms.TextImageRelation.ImageBeforeText
                Cursor = Cursors.Hand
            Case ButtonStyles.Flat
                FlatAppearance.BorderColor = Color.FromArgb(10, 0, 0, 0)
                FlatAppearance.BorderSize = 0
                FlatStyle = Windows.Forms.FlatStyle.Flat
                ImageAlign = Drawing.ContentAlignment.MiddleLeft
                TextAlign = Drawing.ContentAlignment.MiddleLeft
                TextImageRelation = Windows.Forms.TextImageRelation.ImageBeforeText
                Cursor = Cursors.Hand
            ' The three banner values share one appearance here and one painting path in OnPaint,
            ' so nothing in this class tells them apart.
            Case ButtonStyles.BannerLeft, ButtonStyles.BannerCenter, ButtonStyles.BannerRight
                BackColor = Color.Transparent
                FlatAppearance.BorderSize = 0
                FlatAppearance.MouseDownBackColor = Color.FromArgb(20, 255, 255, 255)
                FlatAppearance.MouseOverBackColor = Color.FromArgb(20, 0, 0, 0)
                FlatStyle = Windows.Forms.FlatStyle.Flat
                ' A new Font object is created each time a banner style is applied.
                Font = New Font("Segoe UI", 9.0!, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
                ForeColor = Color.White
                ImageAlign = Drawing.ContentAlignment.MiddleLeft
                TextAlign = Drawing.ContentAlignment.MiddleLeft
                TextImageRelation = Windows.Forms.TextImageRelation.ImageBeforeText
                Cursor = Cursors.Hand

        End Select

        Exit Sub
errorhandler:
        DealError(Err.Description & " @ ctlButton.StyleChange")
        Resume Next
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        On Error GoTo errorhandler

        Dim gfx As Graphics = e.Graphics

        Select Case m_Style
            Case ButtonStyles.Menu
                ' Menu style paints the parent background first, then fills the whole client area
                ' with BackColor, so a transparent BackColor leaves the background visible.
                Me.OnPaintBackground(e)
                Dim backBrush As New SolidBrush(BackColor)
                gfx.FillRectangle(backBrush, New Rectangle(0, 0, Width, Height))
                backBrush.Dispose()
                ' Height decides the layout: at Height 30 a 24px image is drawn at (3,3) with the
                ' text at x 32, while at Height 50 a 32px image, the title, a separator at y 30
                ' and the wrapped description from (44,34) are drawn.
                If Height <= 35 Then
                    'Compact
                    If Image IsNot Nothing Then gfx.DrawImage(Image, 3, 3, 24, 24)
                    gfx.DrawString(Text, Font, Brushes.Navy, 32, 6)
                Else
                    'Normal
                    If Image IsNot Nothing Then gfx.DrawImage(Image, 5, 10, 32, 32)
                    gfx.DrawString(Text, Font, Brushes.Navy, 44, 10)
                    gfx.DrawLine(Pens.LightGray, 46, 30, Width - 6, 30)
                    ' The smaller description font is created and disposed on every paint.
                    Dim descFont As New Font(Font.FontFamily, 7, FontStyle.Regular)
                    gfx.DrawString(Description, descFont, Brushes.DimGray, New Rectangle(44, 34, Width - 50, Height - 34))
                    descFont.Dispose()
                End If
            Case ButtonStyles.BannerLeft, ButtonStyles.BannerCenter, ButtonStyles.BannerRight
                MyBase.OnPaint(e)
            Case ButtonStyles.Flat
                MyBase.OnPaintBackground(e)
                If Image IsNot Nothing Then
                    If Height <= 20 Then
                        ' Short flat buttons draw the image at its own size, clipped to a 16x16
                        ' square at the top-left.
                        gfx.DrawImageUnscaledAndClipped(Image, New Rectangle(0, 0, 16, 16))
                    Else
                        ' Height / 2 - 8 centres a 16px image; at Height 30 that is 7, and at
                        ' Height 25 it is 4.5, which CInt rounds to 4.
                        gfx.DrawImage(Image, 2, CInt(Height / 2 - 8))
                    End If
                End If
                gfx.DrawString(Text, Font, Brushes.Black, 20, CInt(Height / 2 - 8))
            Case Else
                MyBase.OnPaint(e)
        End Select

        Exit Sub
errorhandler:
        DealError(Err.Description & " @ ctlButton_OnPaint")
        Resume Next
    End Sub

End Class
