Imports Xunit

''' <summary>A chat message as the message control (ctlMessage3) shows it.</summary>
Public Class MessageTests
  <Fact> Public Sub SenderNameWithABackslashIsShownWhole()
    Dim msg As New ctlMessage3
    msg.Render(New dbPacket("Message", "Body=Hello,CreateUser\Name=CORP\anna"))
    Assert.StartsWith("CORP\anna (", CType(ServerFixture.Member(msg, "rtb"), RichTextBox).Text)
  End Sub
End Class
