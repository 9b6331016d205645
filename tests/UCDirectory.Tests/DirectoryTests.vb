Imports Xunit

Public Class DirectoryTests

    ''' <summary>A command to the address book's host through the server; its final answer (after PENDING).</summary>
    Private Shared Function Answer(c As Client, sId As String, sInner As String) As String
        c.Send("<Packet><RequestId>" & sId & "</RequestId><Entity>ADDRESSBOOK</Entity>" & sInner & "</Packet>")
        Dim s As String
        Do
            s = c.Receive("<RequestId>" & sId & "</RequestId>")
        Loop While s.Contains("<Result>PENDING</Result>")
        Return s
    End Function

    <Fact> Public Sub HostsTheAddressBooksAndAnswersSearchesFromTheirContacts()
        Using srv As New UcServer(22460, "uc_srv3_directory")
            Dim sBook As String = srv.Create("AddressBook", "<Name>Test book</Name>")
            Dim sBookXml As String = "<DirectoryId>" & sBook & "</DirectoryId>"
            srv.Create("Contact", "<Name>Alice Martin</Name><Tel>0123456789</Tel>" & sBookXml)
            Dim sBob As String = srv.Create("Contact", "<Name>Bob Stone</Name><Tel>0987654321</Tel>" & sBookXml)
            srv.Create("Contact", "<Name>Carol Marsh</Name><Tel>0555555555</Tel>")
            Dim sCaller As String = srv.Create("Contact", "<Name>(Unknown)</Name><Tel>0987654321</Tel>")
            Dim prog As Process = UcServer.StartProgram("UCDirectory.exe", "-debug -Server=127.0.0.1 -Port=" & srv.Port)
            Try
                ' It logs in, hosts the book and marks it ONLINE.
                Assert.True(UcServer.WaitUntil(Function() srv.Admin.Request("<Command>Get</Command><Entity>AddressBook</Entity><Id>" & sBook & "</Id>").Contains("<State>ONLINE</State>"), 30))
                Assert.Contains("<Application>UC Directory</Application>", srv.Admin.Request("<Command>Get</Command><Entity>Session</Entity>"))

                Dim r As String = Answer(srv.Admin, "S1", "<Command>Search</Command><Id>" & sBook & "</Id><SearchFilter><Name>mar</Name></SearchFilter>")
                Assert.Contains("<Result>SUCCESS</Result>", r)
                Assert.Contains("<ContactName>Alice Martin</ContactName>", r)
                Assert.DoesNotContain("Carol", r)
                Assert.Contains("Bob Stone", Answer(srv.Admin, "S2", "<Command>Search</Command><Id>" & sBook & "</Id><SearchFilter/>"))

                ' A number looked up links the caller's contact to the book's entry.
                srv.Admin.Send("<Packet><RequestId>IGNORE</RequestId><Command>SearchTel</Command><Entity>ADDRESSBOOK</Entity><Id>" & sBook & "</Id><Tel>0987654321</Tel><ContactId>" & sCaller & "</ContactId></Packet>")
                Dim sLinked As String = ""
                Assert.True(UcServer.WaitUntil(Function()
                                                   sLinked = srv.Admin.Request("<Command>Get</Command><Entity>Contact</Entity><Id>" & sCaller & "</Id>")
                                                   Return sLinked.Contains("<Name>Bob Stone</Name>")
                                               End Function))
                Assert.Contains("<ForeignId>" & sBob & "</ForeignId>", sLinked)
                Assert.Contains(sBookXml, sLinked)
            Finally
                prog.Kill()
            End Try
        End Using
    End Sub
End Class
