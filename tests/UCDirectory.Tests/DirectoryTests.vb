Imports Xunit

Public Class DirectoryTests

    ''' <summary>A command to the address book's host through the server; its final answer (after PENDING).</summary>
    Private Shared Function Answer(c As Client, sId As String, sInner As String) As String
        ' The RequestId is embedded in the packet so that the loop below can pick out this
        ' command's replies from other traffic on the same client.
        c.Send("<Packet><RequestId>" & sId & "</RequestId><Entity>ADDRESSBOOK</Entity>" & sInner & "</Packet>")
        Dim s As String
        ' Receive is keyed on the RequestId tag, and any reply carrying a PENDING result is
        ' skipped. The caller therefore gets the first non-PENDING reply for that id.
        Do
            s = c.Receive("<RequestId>" & sId & "</RequestId>")
        Loop While s.Contains("<Result>PENDING</Result>")
        Return s
    End Function

    <Fact> Public Sub HostsTheAddressBooksAndAnswersSearchesFromTheirContacts()
        ' Each test starts its own server on the same port, and Using disposes it when the test
        ' ends.
        Using srv As New UcServer(22460, "uc_srv3_directory")
            Dim sBook As String = srv.Create("AddressBook", "<Name>Test book</Name>")
            Dim sBookXml As String = "<DirectoryId>" & sBook & "</DirectoryId>"
            srv.Create("Contact", "<Name>Alice Martin</Name><Tel>0123456789</Tel>" & sBookXml)
            Dim sBob As String = srv.Create("Contact", "<Name>Bob Stone</Name><Tel>0987654321</Tel>" & sBookXml)
            ' Carol also matches the filter "mar" used below but has no DirectoryId. Her absence
            ' from the search result therefore shows that only the book's contacts are searched.
            srv.Create("Contact", "<Name>Carol Marsh</Name><Tel>0555555555</Tel>")
            ' This contact shares Bob's number, so the SearchTel below should resolve it to Bob's
            ' entry.
            Dim sCaller As String = srv.Create("Contact", "<Name>(Unknown)</Name><Tel>0987654321</Tel>")
            ' The program is aimed at this test server's port. Finally kills it even when an
            ' assertion throws, so it does not outlive the test.
            Dim prog As Process = UcServer.StartProgram("UCDirectory.exe", "-debug -Server=127.0.0.1 -Port=" & srv.Port)
            Try
                ' It logs in, hosts the book and marks it ONLINE.
                Assert.True(UcServer.WaitUntil(Function() srv.Admin.Request("<Command>Get</Command><Entity>AddressBook</Entity><Id>" & sBook & "</Id>").Contains("<State>ONLINE</State>"), 30))
                Assert.Contains("<Application>UC Directory</Application>", srv.Admin.Request("<Command>Get</Command><Entity>Session</Entity>"))

                ' With the filter "mar", Alice Martin is returned from the book, and Carol Marsh,
                ' who is outside it, is not.
                Dim r As String = Answer(srv.Admin, "S1", "<Command>Search</Command><Id>" & sBook & "</Id><SearchFilter><Name>mar</Name></SearchFilter>")
                Assert.Contains("<Result>SUCCESS</Result>", r)
                Assert.Contains("<ContactName>Alice Martin</ContactName>", r)
                Assert.DoesNotContain("Carol", r)
                ' An empty SearchFilter is expected to return the book's contacts, Bob included.
                Assert.Contains("Bob Stone", Answer(srv.Admin, "S2", "<Command>Search</Command><Id>" & sBook & "</Id><SearchFilter/>"))

                ' A number looked up links the caller's contact to the book's entry.
                srv.Admin.Send("<Packet><RequestId>IGNORE</RequestId><Command>SearchTel</Command><Entity>ADDRESSBOOK</Entity><Id>" & sBook & "</Id><Tel>0987654321</Tel><ContactId>" & sCaller & "</ContactId></Packet>")
                Dim sLinked As String = ""
                Assert.True(UcServer.WaitUntil(Function()
                                                   sLinked = srv.Admin.Request("<Command>Get</Command><Entity>Contact</Entity><Id>" & sCaller & "</Id>")
                                                   Return sLinked.Contains("<Name>Bob Stone</Name>")
                                               End Function))
                ' After the link, the caller's contact takes Bob's id as its ForeignId and the
                ' book's id as its DirectoryId.
                Assert.Contains("<ForeignId>" & sBob & "</ForeignId>", sLinked)
                Assert.Contains(sBookXml, sLinked)
            Finally
                prog.Kill()
            End Try
        End Using
    End Sub

    <Fact> Public Sub AnUnknownCallersContactIsLinkedToTheBookEntryOfItsNumberOnly()
        Using srv As New UcServer(22460, "uc_srv3_directory")
            Dim sBook As String = srv.Create("AddressBook", "<Name>Test book</Name>")
            Dim sBob As String = srv.Create("Contact", "<Name>Bob Stone</Name><Tel>0987654321</Tel><DirectoryId>" & sBook & "</DirectoryId>")
            ' The device 201 belongs to this equipment, so calls reported on it come through the
            ' PBX's host.
            Dim sEq As String = srv.Create("Equipment", "<Name>PBX</Name><ClassType>EP</ClassType>")
            Dim sDev As String = srv.Create("Device", "<ShortName>201</ShortName><ClassType>DE</ClassType><EquipmentId>" & sEq & "</EquipmentId>")
            Dim prog As Process = UcServer.StartProgram("UCDirectory.exe", "-debug -Server=127.0.0.1 -Port=" & srv.Port)
            Try
                Assert.True(UcServer.WaitUntil(Function() srv.Admin.Request("<Command>Get</Command><Entity>AddressBook</Entity><Id>" & sBook & "</Id>").Contains("<State>ONLINE</State>"), 30))
                ' The PBX's host reports two calls to 201: from a number that no book holds (its contact made), then from Bob's.
                Dim GetUnknown = Function() srv.Admin.Request("<Command>Get</Command><Entity>Contact</Entity><Filter><Tel>0555000111</Tel></Filter>")
                Using h As Client = srv.Service("Tel")
                    ' Each entry holds a connection Id, a HostCallId and a caller number,
                    ' separated by commas.
                    For Each s In {"L1,C1,0555000111", "L2,C2,0987654321"}
                        Dim v() As String = s.Split(","c)
                        ' Each event reports a RINGING connection on device 201 with the given
                        ' caller number.
                        h.Send("<Packet Type=""Event""><Event>Update</Event><Entity>Connection</Entity><Id>" & v(0) & "</Id><Values><DeviceId>" & sDev & "</DeviceId><State>RINGING</State><HostCallId>" & v(1) & "</HostCallId><Caller><Tel>" & v(2) & "</Tel></Caller><Called><Tel>201</Tel></Called></Values></Packet>")
                        ' The first pass waits until a contact for 0555000111 exists. On the
                        ' second pass this condition is already true, so the loop does not wait
                        ' for Bob's call to be handled. That wait happens in the poll below.
                        Assert.True(UcServer.WaitUntil(Function() GetUnknown().Contains("<ClassType>")))
                    Next
                    Dim sLinked As String = ""
                    Assert.True(UcServer.WaitUntil(Function()
                                                       ' A contact whose ForeignId is Bob's id only appears
                                                       ' once the second call's number has been linked to
                                                       ' the book entry.
                                                       sLinked = srv.Admin.Request("<Command>Get</Command><Entity>Contact</Entity><Filter><ForeignId>" & sBob & "</ForeignId></Filter>")
                                                       Return sLinked.Contains("<Name>Bob Stone</Name>")
                                                   End Function, 20))
                    Assert.Contains("<Tel>0987654321</Tel>", sLinked)
                    Assert.Contains("<DirectoryId>" & sBook & "</DirectoryId>", sLinked)
                    Dim sUnknown As String = GetUnknown()
                    Assert.Contains("<ClassType>CI</ClassType>", sUnknown)
                    ' The unknown caller's contact points to the equipment, not the book. This
                    ' shows that only the number held in the book was linked to it.
                    Assert.Contains("<DirectoryId>" & sEq & "</DirectoryId>", sUnknown)
                End Using
            Finally
                prog.Kill()
            End Try
        End Using
    End Sub
End Class
