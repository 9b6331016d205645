Imports System.Windows.Forms
Imports Xunit

''' <summary>The server's phrases in the TEST language: each is looked up and listed in the translator window.</summary>
Public Class TranslationTests

  ''' <summary>
  ''' The TEST language gives the phrase reversed with a leading "#", and the argument "2.6" fills
  ''' &lt;1&gt; in that result. The translator window lists the phrase with &lt;1&gt; still
  ''' unfilled, so the listing holds the phrase as looked up, not as returned.
  ''' </summary>
  <Fact> Public Sub PhraseIsLookedUpAndListedInTheTranslator()
    Dim t As New UCClient.Translation("UCServer", "TEST")
    Assert.Equal(".desnecil ton si 2.6 noisrev revreS#", t.Translate("Server version <1> is not licensed.", False, "2.6"))
    ' Single fails unless exactly one open translator window belongs to this Translation instance.
    ' So the Translate call above must have opened it.
    Dim f As UCClient.frmTranslation = Application.OpenForms.OfType(Of UCClient.frmTranslation).Single(Function(x) x.oTranslation Is t)
    Dim oList As ListView = f.Controls.OfType(Of ListView).Single
    ' Column 1 holds the source phrase and column 2 its translation, both still with the
    ' placeholder.
    Assert.Contains(oList.Items.Cast(Of ListViewItem), Function(i) i.SubItems(1).Text = "Server version <1> is not licensed." AndAlso
                                                            i.SubItems(2).Text = ".desnecil ton si <1> noisrev revreS#")
    ' Closing the window removes it from Application.OpenForms.
    f.Close()
  End Sub

  <Fact> Public Sub ADateAndTimeOfTwoDaysAgoShowsItsWeekday()
    Dim t As New UCClient.Translation("UCServer", "TEST")
    ' A date two days back at 10:00 comes out as its translated weekday alone. For example, if
    ' today is Wednesday, d is Monday 10:00 and the expected result is t.Translate("Monday").
    Dim d As Date = Date.Today.AddDays(-2).AddHours(10)
    Assert.Equal(t.Translate(d.DayOfWeek.ToString), t.TranslateDateTime(d, False))
  End Sub

  <Fact> Public Sub AnEllipsisBeforeAColonKeepsBoth()
    Dim t As New UCClient.Translation("UCServer", "TEST")
    ' Only "Name" is looked up, and the "...:" tail is appended unchanged.
    Assert.Equal(t.Translate("Name") & "...:", t.Translate("Name...:"))
  End Sub
End Class
