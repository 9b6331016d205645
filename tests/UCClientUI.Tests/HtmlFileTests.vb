Imports Xunit

''' <summary>The web page templates (HtmlFile) as the web console serves them.</summary>
Public Class HtmlFileTests
  <Fact> Public Sub ALoopOverRowsRepeatsOnlyItsBody()
    Dim xPage As New dbPacket("Page")
    xPage.Value("Rows\Row1\Name") = "Anna"
    xPage.Value("Rows\Row2\Name") = "Ben"
    ' Every template name returns this text, so no file is read; Finally puts the host back.
    UCClientUi.HtmlFileHost = Function(s) "<ul>[[$for r in Rows]]<li>[[%r\Name]]</li>[[$next r]]</ul><p>End</p>"
    Try
      Dim html As New HtmlFile("list.htm", "", xPage)
      ' The loop repeats its body for each child of Rows, with r bound to that child; the text
      ' after [[$next r]] appears once.
      html.Process(Nothing)
      Assert.Equal("<ul><li>Anna</li><li>Ben</li></ul><p>End</p>", html.GetText())
    Finally
      UCClientUi.HtmlFileHost = Nothing
    End Try
  End Sub
End Class
