''' <summary>
''' The translator window that Translation opens in debug or create mode: it names the application and
''' language and lists each phrase looked up, with its translation (empty where the dictionary has none).
''' </summary>
Public Class frmTranslation
  Inherits System.Windows.Forms.Form

  Friend WithEvents lblApplication As New System.Windows.Forms.Label
  Friend WithEvents lblLanguage As New System.Windows.Forms.Label
  Friend WithEvents lstPhrases As New System.Windows.Forms.ListView
  Public oTranslation As Translation

  Public Sub New()
    Me.Text = "Translation"
    Me.Size = New System.Drawing.Size(600, 400)
    lblApplication.SetBounds(8, 8, 280, 20)
    lblLanguage.SetBounds(296, 8, 280, 20)
    lstPhrases.SetBounds(8, 32, 568, 320)
    lstPhrases.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
    lstPhrases.View = System.Windows.Forms.View.Details
    lstPhrases.Columns.Add("Context", 150)
    lstPhrases.Columns.Add("Phrase", 200)
    lstPhrases.Columns.Add("Translation", 200)
    Me.Controls.AddRange(New System.Windows.Forms.Control() {lblApplication, lblLanguage, lstPhrases})
  End Sub

  Public Sub AddPhrase(sContext As String, sOld As String, sNew As String)
    If Me.InvokeRequired Then
      Me.BeginInvoke(New Action(Of String, String, String)(AddressOf AddPhrase), sContext, sOld, sNew)
      Exit Sub
    End If
    lstPhrases.Items.Add(New System.Windows.Forms.ListViewItem(New String() {sContext, sOld, If(sNew, "")}))
  End Sub
End Class
