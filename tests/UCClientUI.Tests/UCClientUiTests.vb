Imports System.Reflection
Imports Xunit

''' <summary>The library's module: a software package that the server sends is unpacked.</summary>
Public Class UCClientUiTests
  <Fact> Public Sub PackageUnpacksWhole()
    Dim sFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "ui-test-" & Guid.NewGuid.ToString("N") & ".pkg")
    ' An add-in of 16 MB: the package is read in more than one chunk.
    Dim sAddin As New String("x"c, 16000000)
    Using fs As New IO.FileStream(sFile, IO.FileMode.Create), gz As New IO.Compression.GZipStream(fs, IO.Compression.CompressionMode.Compress)
      Dim b As Byte() = Text.Encoding.UTF8.GetBytes("<Package><Files /><Addins><Addin>" & sAddin & "</Addin></Addins></Package>")
      gz.Write(b, 0, b.Length)
    End Using
    Dim xPacket As New dbPacket("Package")
    GetType(UCClientUi).GetMethod("DecompressFiles", BindingFlags.Static Or BindingFlags.NonPublic).Invoke(Nothing, New Object() {sFile, xPacket})
    Assert.Equal(sAddin, xPacket.Value("Addins\Addin"))
    IO.Directory.Delete(Replace(sFile, ".pkg", ""))
  End Sub
End Class
