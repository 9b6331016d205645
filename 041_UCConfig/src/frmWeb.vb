''' <summary>
''' The notes page of a PBX model in a browser window. The page is the branded HelpUrl with %item%
''' standing for the topic (the model's key, from lnkNotes.Tag) and %lang% for the language, as 019's
''' help pages are found. Without a branded HelpUrl there is no page and nothing is shown.
''' </summary>
Public Class frmWeb
    Inherits System.Windows.Forms.Form
    Friend WithEvents Browser As New WebBrowser

    Public Sub New()
        Browser.Dock = DockStyle.Fill
        Controls.Add(Browser)
        Size = New Size(800, 600)
    End Sub

    Public Sub ShowPbxNotes(ByVal sTopic As String)
        On Error GoTo ErrHandler
        Dim sUrl As String = libBranding.GetBrandingText("HelpUrl", "")
        If Len(sUrl) = 0 Then Return

        sUrl = Replace(sUrl, "%item%", sTopic)
        sUrl = Replace(sUrl, "%lang%", UCClientUI.UCClientUi.gTranslate.LanguageCode)
        Text = QT("Notes") & ": " & sTopic
        Browser.Navigate(sUrl)
        Show()
        BringToFront()
        Exit Sub
ErrHandler:
        DealError(Err.Description & "  @  frmWeb.ShowPbxNotes")
        Resume Next
    End Sub

    Private Sub frmWeb_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        ' The one window (gfrmWeb) is hidden, not disposed, so that it shows again for the next model.
        If e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = True
            Hide()
        End If
    End Sub
End Class
