' Shows the local and remote video views side by side when the device reports a video start, and
' hides them on stop. ProcessEvent reads the packet's Event value and, on VIDEOSTART, docks the
' device's two video controls into the split panels before showing the form.
Imports tools.common
Imports System.Windows.Forms.Control
Imports UCClient.dbPacket


Public Class frmVideo

    Public Sub AddVideoToPanel(ByVal _VideoViewer As Control, ByVal _Panel As Panel)
        On Error GoTo EH

        ' Setting Parent moves the control out of any earlier parent, so repeated VIDEOSTART
        ' events reuse the same controls.
        _VideoViewer.Parent = _Panel
        _VideoViewer.Dock = DockStyle.Fill
        _VideoViewer.Visible = True

restart:    Return
EH:     DealError(Err.Description & "  @  frmVideo.AddVideoToPanel") : Resume Next
    End Sub

    Public Sub ProcessEvent(ByVal xEvent As UCClient.dbPacket)
        On Error GoTo EH

        Select Case UCase(xEvent.Value("Event"))
            Case "VIDEOSTART"
                AddVideoToPanel(gDevice.GetProperty("LocalVideoControl"), Me.Split.Panel1)
                AddVideoToPanel(gDevice.GetProperty("RemoteVideoControl"), Me.Split.Panel2)
                Me.Show()
            Case "VIDEOSTOP"
                Me.Hide()
        End Select

restart:    Return
EH:     DealError(Err.Description & "  @  frmVideo.ProcessEvent") : Resume Next
    End Sub

    Private Sub frmVideo_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        On Error GoTo EH

        ' A user close only hides the form, so the same instance can be shown again; closes for
        ' other reasons go ahead.
        If e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = True
            Me.Hide()
        End If
    
restart:    Return
EH:     DealError(Err.Description & "  @  frmVideo.frmVideo_FormClosing") : Resume Next

    End Sub
End Class
