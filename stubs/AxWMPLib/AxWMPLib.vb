' Stands in for AxWMPLib (the Windows Media Player ActiveX control wrapper), which is Windows-only and not
' served by any package: the members that 019_UCClientUI's ctlCallPlayer uses. It is a plain control that
' keeps the URL and the play state; it plays no sound.
Imports System.ComponentModel
Imports System.Windows.Forms

Namespace AxWMPLib
  Public Class AxWindowsMediaPlayer
    Inherits Control
    Implements ISupportInitialize

    Public Property URL As String = ""
    Public Property OcxState As AxHost.State
    Public ReadOnly Property Ctlcontrols As New PlayerControls(Me)
    ' 0 undefined, 1 stopped, 3 playing (the values ctlCallPlayer compares with).
    Public Property playState As Integer

    Public Sub close()
      playState = 0
    End Sub
    Public Sub BeginInit() Implements ISupportInitialize.BeginInit
    End Sub
    Public Sub EndInit() Implements ISupportInitialize.EndInit
    End Sub
  End Class

  Public Class PlayerControls
    Private ReadOnly m_Player As AxWindowsMediaPlayer
    Public Sub New(player As AxWindowsMediaPlayer)
      m_Player = player
    End Sub
    Public Sub play()
      If Len(m_Player.URL) > 0 Then m_Player.playState = 3
    End Sub
    Public Sub [stop]()
      m_Player.playState = 1
    End Sub
  End Class
End Namespace
