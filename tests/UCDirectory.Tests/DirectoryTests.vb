Imports UCClient
Imports Xunit

Public Class DirectoryTests
    Private Const Book As String = "ab1"
    Private Const Alice As String = "<CONTACT><Id>c1</Id><Name>Alice Martin</Name><Tel>0123456789</Tel><DirectoryId>ab1</DirectoryId></CONTACT>"
    Private Const Bob As String = "<CONTACT><Id>c2</Id><Name>Bob Stone</Name><Tel>0987654321</Tel><DirectoryId>ab1</DirectoryId></CONTACT>"

    ''' <summary>The server's side: the address book to host, and its contacts as a Get of CONTACT filters them.</summary>
    Private Shared Function Serve(p As dbPacket) As dbPacket
        Select Case UCase(p.Value("Command")) & " " & UCase(p.Value("Entity"))
            Case "MONITOR ADDRESSBOOK"
                Return UCDatabase.StringToPacket("<Packet><Result>SUCCESS</Result><Entities><ADDRESSBOOK><Id>" & Book & "</Id><Name>Test book</Name></ADDRESSBOOK></Entities></Packet>")
            Case "GET CONTACT"
                Dim f As dbPacket = p.SubPacket("Filter")
                If f.Value("DirectoryId") <> Book Then Return New dbResult("SUCCESS")
                Dim sRows As String = Alice & Bob
                If f.HasValue("Tel") Then sRows = If(f.Value("Tel") = "0987654321", Bob, "")
                If f.HasValue("Name") AndAlso f.SubPacket("Name").Attribute("Operator") = "LIKE" Then sRows = If(InStr(LCase("Alice Martin"), LCase(f.Value("Name"))) > 0, Alice, "")
                Return UCDatabase.StringToPacket("<Packet><Result>SUCCESS</Result><Entities>" & sRows & "</Entities></Packet>")
        End Select
        Return Nothing
    End Function

    Private Shared Function Answer(srv As FakeUcServer, sHostRequestId As String) As dbPacket
        Return srv.WaitFor(Function(p) p.Value("RequestId") = sHostRequestId)
    End Function

    <Fact> Public Sub HostsTheAddressBooksAndAnswersSearchesFromTheirContacts()
        Using srv As New FakeUcServer With {.Reply = AddressOf Serve}
            Dim prog As Process = FakeUcServer.StartProgram("UCDirectory.exe", "-debug -Server=127.0.0.1 -Port=" & srv.Port)
            Try
                Assert.Equal("UC Directory", srv.WaitFor("LoginService").Value("Application"))
                Assert.Equal(Book, srv.WaitFor("Host", "ADDRESSBOOK").Value("Hosts\Host\Id"))
                Assert.NotNull(srv.WaitFor(Function(p) p.Value("Command") = "Set" AndAlso p.Value("Values\State") = "ONLINE"))

                srv.Send("<Packet><Command>Search</Command><Entity>ADDRESSBOOK</Entity><Id>ab1</Id><HostRequestId>HOSTED:s9:1</HostRequestId><SearchFilter><Name>mar</Name></SearchFilter></Packet>")
                Dim r As dbPacket = Answer(srv, "HOSTED:s9:1")
                Assert.Equal("SUCCESS", r.Value("Result"))
                Assert.Equal(1, r.SubPacket("Entities").Count)
                Assert.Equal("Alice Martin", r.Value("Entities\#1\ContactName"))

                srv.Send("<Packet><Command>Search</Command><Entity>ADDRESSBOOK</Entity><Id>ab1</Id><HostRequestId>HOSTED:s9:2</HostRequestId><SearchFilter/></Packet>")
                Assert.Equal(2, Answer(srv, "HOSTED:s9:2").SubPacket("Entities").Count)

                srv.Send("<Packet><Command>Search</Command><Entity>ADDRESSBOOK</Entity><Id>zz</Id><HostRequestId>HOSTED:s9:3</HostRequestId><SearchFilter/></Packet>")
                Assert.Equal("NOTHOSTED", Answer(srv, "HOSTED:s9:3").Value("ErrorCode"))

                srv.Send("<Packet><Command>SearchTel</Command><Entity>ADDRESSBOOK</Entity><Id>ab1</Id><HostRequestId>HOSTED:s9:4</HostRequestId><Tel>0987654321</Tel><ContactId>k9</ContactId></Packet>")
                Dim s As dbPacket = srv.WaitFor(Function(p) p.Value("Command") = "Set" AndAlso p.Value("Entity") = "Contact")
                Assert.Equal("k9", s.Value("Id"))
                Assert.Equal("c2", s.Value("Values\ForeignId"))
                Assert.Equal(Book, s.Value("Values\DirectoryId"))
                Assert.Equal("Bob Stone", s.Value("Values\Name"))
            Finally
                prog.Kill()
            End Try
        End Using
    End Sub
End Class
