Imports System.Net
Imports System.Net.Http
Imports UCClient
Imports Xunit

''' <summary>The bodies of POST requests (url-encoded, JSON, XML) as ProcessHttpPost turns them into packets.</summary>
Public Class PostTests
  ''' <summary>
  ''' Starts a listener on 22282, posts the body to it with the given content type, and hands the
  ''' received request to ProcessHttpPost. The response is closed before t.Wait, so the client's
  ''' post can complete.
  ''' </summary>
  Private Function Post(sType As String, sBody As String) As dbPacket
    Using l As New HttpListener, c As New HttpClient
      l.Prefixes.Add("http://127.0.0.1:22282/")
      l.Start()
      Dim t = c.PostAsync("http://127.0.0.1:22282/x", New StringContent(sBody, Text.Encoding.UTF8, sType))
      Dim ctx As HttpListenerContext = l.GetContext()
      Dim p As dbPacket = modHttpServer.ProcessHttpPost(Nothing, ctx.Request)
      ctx.Response.Close()
      t.Wait()
      Return p
    End Using
  End Function

  <Fact> Public Sub FormJsonAndXmlBodiesBecomePackets()
    ' The keys carry the path: underscores split levels, "__Type_NUMBER" sets a Type attribute,
    ' each repeated ADD_ key adds one more item (two here), and the decoded Filter_ value is XML
    ' that becomes a subtree.
    Dim p As dbPacket = Post("application/x-www-form-urlencoded", "Values_Name=Anna+Berg&Values_Tel__Type_NUMBER=201&ADD_Items_Item=a&ADD_Items_Item=b&Filter_=%3CFilter%3E%3CId%3E7%3C%2FId%3E%3C%2FFilter%3E")
    Assert.Equal("Anna Berg", p.Value("PostForm\Values\Name"))
    Assert.Equal("NUMBER", p.SubPacket("PostForm\Values\Tel").Attribute("Type"))
    Assert.Equal("201", p.Value("PostForm\Values\Tel"))
    Assert.Equal(2, p.SubPacket("PostForm\Items").SubPackets.Count)
    Assert.Equal("7", p.Value("PostForm\Filter\Id"))

    ' JSON lands under FormData; an array's elements take the key plus their 1-based position, so
    ' "b", the second of Tags, is Tags2.
    p = Post("application/json", "{""User"":{""Name"":""Anna"",""Tel"":""201""},""Tags"":[""a"",""b""]}")
    Assert.Equal("Anna", p.Value("FormData\User\Name"))
    Assert.Equal("201", p.Value("FormData\User\Tel"))
    Assert.Equal("b", p.Value("FormData\Tags2"))

    ' An XML body lands under FormData with its own root element kept.
    p = Post("text/xml", "<Packet><Entity>Device</Entity></Packet>")
    Assert.Equal("Device", p.Value("FormData\Packet\Entity"))
  End Sub

  <Fact> Public Sub JsonKeepsTheNumbersOfAnArrayAndTheCommasOfAString()
    ' A number in an array keeps its position key (2 is Ids2), and a comma inside a string value
    ' does not split it.
    Dim p As dbPacket = Post("application/json", "{""Ids"":[1,2],""Name"":""Berg, Anna"",""Tel"":""201""}")
    Assert.Equal("2", p.Value("FormData\Ids2"))
    Assert.Equal("Berg, Anna", p.Value("FormData\Name"))
    Assert.Equal("201", p.Value("FormData\Tel"))
  End Sub
End Class
