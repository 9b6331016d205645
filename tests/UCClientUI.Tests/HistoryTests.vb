Imports System.Reflection
Imports Xunit

''' <summary>
''' The call history's filter dialog: the choices become the CONNECTIONHISTORY filter and its
''' summary text.
''' </summary>
Public Class HistoryTests
  ''' <summary>
  ''' Visual Basic exposes designer controls declared WithEvents as properties, so they are read
  ''' with GetProperty, public or not; an unknown name gives Nothing, and GetValue then throws.
  ''' </summary>
  Private Shared Function Member(o As Object, sName As String) As Object
    Return o.GetType().GetProperty(sName, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).GetValue(o)
  End Function

  <Fact> Public Sub FilterDialogBuildsTheHistoryFilter()
    Dim history As New CallHistory
    history.Initialize("CallHistory", New dbFilter("All"))
    ' The dialog is modal: a timer fills it in and presses OK.
    Dim tmr As New Timer With {.Interval = 100}
    ' The Tick runs inside the dialog's modal loop, which still pumps the timer; it stops the
    ' timer first so the dialog is filled only once.
    AddHandler tmr.Tick, Sub()
                           For Each dlg As Form In Application.OpenForms
                             If dlg.GetType().Name <> "frmCallFilter" Then Continue For
                             tmr.Stop()
                             ' Direction index 2 gives "O" (Outbound), Answered index 2 gives
                             ' Missed=1 (Not answered), and External index 1 gives External=1.
                             CType(Member(dlg, "cmbDirection"), ComboBox).SelectedIndex = 2
                             CType(Member(dlg, "cmbAnswered"), ComboBox).SelectedIndex = 2
                             CType(Member(dlg, "cmbExternal"), ComboBox).SelectedIndex = 1
                             CType(Member(dlg, "txtDur1"), TextBox).Text = "30"
                             CType(Member(dlg, "OK"), Button).PerformClick()
                             Exit For
                           Next
                         End Sub
    tmr.Start()
    ' ConfigureFilter returns only after the dialog closes; the result holds the Filter and its
    ' FilterText.
    Dim res As dbResult = history.ConfigureFilter("", Nothing)

    Assert.True(res.Success)
    Dim xFilter As dbPacket = res.Packet.SubPacket("Filter")
    Assert.Equal("O", xFilter.Value("CallHistory.Direction"))
    Assert.Equal("1", xFilter.Value("CallHistory.Missed"))
    Assert.Equal("1", xFilter.Value("CallHistory.External"))
    ' Calls with no External value count as internal.
    Assert.Equal("isnull(CallHistory.External,0)", xFilter.SubPacket("CallHistory.External").Attribute("Expression"))
    ' The minimum duration of 30 becomes a Duration element with Operator GE.
    Dim xDuration As dbPacket = xFilter.SubPacket("Duration")
    Assert.Equal("GE", xDuration.Attribute("Operator"))
    Assert.Equal("30", xDuration.InnerText)
    ' StartsWith is used because more text may follow the duration.
    Assert.StartsWith("Outbound, Not answered, External calls, >=30", res.Packet.Value("FilterText"))
  End Sub

  <Fact> Public Sub FilterDialogKeepsTheDayPicked()
    Dim history As New CallHistory
    history.Initialize("CallHistory", New dbFilter("All"))
    ' The handler fills the dialog once it opens, as the timer does in the test above.
    ServerFixture.OnForm("frmCallFilter", Sub(dlg)
                                            ' Index 2 in the day list gives Day 1 and the text
                                            ' Monday.
                                            CType(Member(dlg, "cmbDay"), ComboBox).SelectedIndex = 2
                                            CType(Member(dlg, "OK"), Button).PerformClick()
                                          End Sub)
    Dim res As dbResult = history.ConfigureFilter("", Nothing)

    Assert.True(res.Success)
    Assert.Equal("1", res.Packet.SubPacket("Filter").Value("Day"))
    Assert.Equal("Monday", res.Packet.Value("FilterText"))
  End Sub
End Class
