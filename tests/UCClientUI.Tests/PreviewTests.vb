Imports Xunit

''' <summary>The call and message popup (frmPreview).</summary>
Public Class PreviewTests
  <Fact> Public Sub AMessageAfterACallWithNineButtonsHidesTheNinth()
    ' The shared settings are swapped for an empty packet and put back in Finally, so later tests
    ' see the original.
    Dim xOld As dbPacket = Common.xCombinedSettings
    Common.xCombinedSettings = New dbPacket("Settings")
    ' The form is created from the library's assembly through its non-public constructor. Held as
    ' Object, the Render and btnActions calls below bind late.
    Dim frm As Object = Activator.CreateInstance(GetType(TrayMenu).Assembly.GetType("UCClientUI.frmPreview"), True)
    Try
      ' The new-contact action and eight custom buttons fill all nine slots.
      For i As Integer = 1 To 8
        Common.xCombinedSettings.Value("User\Events\Applications\App" & i & "\Id") = "Button"
      Next
      frm.Show()
      ' An incoming ringing call uses all nine slots, so slot 9 shows.
      frm.Render("CONNECTION", New dbPacket("Connection", "State=RINGING,Direction=I"))
      Assert.True(frm.btnActions(9).Visible)
      frm.Render("MESSAGE", New dbPacket("Message", "Id=1,Body=Hello"))
      Assert.True(frm.btnActions(2).Visible)
      ' The message keeps slot 2 in use. Slot 3 and the call's slot 9 must be hidden, not left
      ' over from the call.
      Assert.False(frm.btnActions(3).Visible)
      Assert.False(frm.btnActions(9).Visible)
    Finally
      frm.Close()
      Common.xCombinedSettings = xOld
    End Try
  End Sub
End Class
