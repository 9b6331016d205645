Imports Xunit

''' <summary>The call player (ctlCallPlayer) plays a recording found in the recordings folder.</summary>
Public Class CallPlayerTests
  <Fact> Public Sub PlayerIsGivenTheRecordingFile()
    ' A fresh folder for each run, named from a Guid in its 32-digit form without hyphens.
    Dim sDir As String = IO.Path.Combine(IO.Path.GetTempPath(), "ui-rec-" & Guid.NewGuid.ToString("N"))
    IO.Directory.CreateDirectory(sDir)
    ' The file's content is all zeros; the test checks only the path handed to the player.
    IO.File.WriteAllBytes(IO.Path.Combine(sDir, "call1.wav"), New Byte(43) {})
    Dim player As New ctlCallPlayer
    Dim r As dbResult = player.Play(New dbPacket("Connection", "Filename=call1.wav,Path=" & sDir))
    Assert.True(r.Success)
    ' The player's URL is the packet's Path joined with its Filename.
    Assert.Equal(IO.Path.Combine(sDir, "call1.wav"), CType(ServerFixture.Member(player, "wmp"), AxWMPLib.AxWindowsMediaPlayer).URL)
    IO.Directory.Delete(sDir, True)
  End Sub
End Class
