Imports Xunit

Public Class PacketTests
  <Fact> Public Sub PathsSetAndReadByNameIndexAndId()
    Dim p As New dbPacket("Packet")
    ' Paths split on backslashes and create the nodes they lack; the read below shows that names
    ' match regardless of case.
    p.Value("A\B") = "1"
    Assert.Equal("1", p.Value("a\b"))
    p.Append(New dbPacket("Item", "Id=x1,Name=First"))
    p.Append(New dbPacket("Item", "Id=x2,Name=Second"))
    ' "#n" picks the nth child counting from 1: A is child 1, so the Items are 2 and 3, and #3 is
    ' Second.
    Assert.Equal("Second", p.Value("#3\Name"))
    ' "!id" picks the child whose Id matches regardless of case, so !X1 finds x1.
    Assert.Equal("First", p.Value("!X1\Name"))
    ' A missing path reads as the empty string unless a default is given.
    Assert.Equal("", p.Value("Missing"))
    Assert.Equal("dflt", p.Value("Missing", "dflt"))
    ' The indexer gives the node itself where it has children, and the text where the path ends at
    ' a leaf.
    Assert.IsType(Of dbPacket)(p("A"))
    Assert.Equal("1", p("A\B"))
  End Sub

  <Fact> Public Sub BlankIsWrittenOnlyWhenForced()
    Dim p As New dbValues("Name=n,Ddi=d")
    ' A blank with force False removes Name; with True an empty Email is stored; without the flag
    ' the blank clears Ddi as False does.
    p.Value("Name", False) = ""
    p.Value("Email", True) = ""
    p.Value("Ddi") = ""
    Assert.False(p.HasValue("Name"))
    Assert.True(p.HasValue("Email"))
    Assert.False(p.HasValue("Ddi"))
  End Sub

  <Fact> Public Sub CloneRenamesAndMergeReportsChanges()
    Dim p As New dbPacket("Device", "Id=1,State=ONHOOK,Call.State=IDLE")
    Dim c As dbPacket = p.Clone("Copy")
    Assert.Equal("Copy", c.Name)
    ' The clone is a separate copy under the new name, so changing it leaves the original's State
    ' as it was.
    c.Value("State") = "CHANGED"
    Assert.Equal("ONHOOK", p.Value("State"))
    ' Merge returns each changed path followed by a comma, with dotted names turned into backslash
    ' paths; the blank Name and Id change nothing, so Id stays 1.
    Dim sChanges As String = p.Merge(New dbPacket("X", "State=RINGING,Call.State=ALERTING,Name=,Id="))
    Assert.Equal("State,Call\State,", sChanges)
    Assert.False(p.HasValue("Name"))
    Assert.Equal("1", p.Id)
    Assert.Equal("", p.Merge(New dbPacket("X", "State=RINGING")))
    ' With True, values already held are kept, so State stays RINGING, and only the new Text is
    ' added and reported.
    Assert.Equal("Text,", p.Merge(New dbPacket("X", "State=BUSY,Text=t"), True))
    Assert.Equal("RINGING", p.Value("State"))
  End Sub

  <Fact> Public Sub ListReplaceAppendsAnUnknownIdOnlyWhenAsked()
    Dim l As New dbPacketList(XmlHelper.CreateElement("Packet"))
    ' x1 is appended because of True; x2 with False is dropped, as its Id is unknown; X1 matches
    ' x1 regardless of case and replaces it, leaving one item named Changed.
    l.Replace(New dbPacket("Item", "Id=x1,Name=First"), True)
    l.Replace(New dbPacket("Item", "Id=x2,Name=Second"), False)
    l.Replace(New dbPacket("Item", "Id=X1,Name=Changed"), False)
    Assert.Equal(1, l.Count)
    Assert.Equal("Changed", l.Packet.Value("!x1\Name"))
  End Sub

  <Fact> Public Sub ResultReadsReplyAndFallsBackToErrorText()
    ' Success follows the Result element; the entities come from Entities, and Entities(1) counts
    ' from 0.
    Dim r As New dbResult(UCDatabase.StringToPacket("<Packet><RequestId>7</RequestId><Result>SUCCESS</Result><Entities><Device><Id>d1</Id></Device><Device><Id>d2</Id></Device></Entities></Packet>"))
    Assert.True(r.Success)
    Assert.Equal("d1", r.FirstEntity.Id)
    Assert.Equal(2, r.Rows("Entities").Count)
    Assert.Equal("d2", r.Entities(1).Id)
    ' A result built from a code takes its error text from the ErrorText table under that code.
    Dim f As New dbResult("FAILURE", "NOPERMISSION")
    Assert.False(f.Success)
    Assert.Equal(UCDatabase.GetText("ErrorText", "NOPERMISSION"), f.ErrorText)
    ' With no entities, FirstEntity is an empty packet, so its Id reads "" rather than failing.
    Assert.Equal("", New dbResult("FAILURE").FirstEntity.Id)
  End Sub

  <Fact> Public Sub BuildersWriteTheRequestParts()
    ' Each repeated key becomes its own element, in the order given.
    Dim f As New dbFilter("ClassType=DA,ClassType=DE")
    Assert.Equal("<Filter><ClassType>DA</ClassType><ClassType>DE</ClassType></Filter>", f.OuterXml)
    Assert.Equal("<Filter><Id Operator=""NE"">x</Id></Filter>", New dbFilter("Id", "x", "NE").OuterXml)
    ' A backslash path becomes a sub-packet and a plain name becomes a value.
    Dim x As New dbFields("Id,Call\All")
    Assert.True(x.HasValue("Id") And x.HasSubPacket("Call\All"))
    Assert.Equal("<Sort><Start Order=""DESC"" /></Sort>", New dbSorts("Start", True).OuterXml)
    ' Each id=host pair becomes a Host element with Id and HostId.
    Assert.Equal("<Hosts><Host><Id>d1</Id><HostId>h1</HostId></Host></Hosts>", New dbHosts("d1=h1").OuterXml)
  End Sub
End Class
