Imports System.Drawing
Imports UCClient
Imports Xunit

Public Class CallMatcherTests
    <Fact> Public Sub WithoutTheMatchingLicenceItSaysSoAndStaysIdle()
        Using srv As New FakeUcServer
            Dim prog As Process = FakeUcServer.StartProgram("UCCallMatcher.exe", "-debug -Server=127.0.0.1:" & srv.Port)
            Try
                Assert.Equal("UC Call Matcher", srv.WaitFor("LoginService").Value("Application"))
                Assert.Equal("MATCHING", srv.WaitFor("RequestResource").Value("Resource"))
                Assert.NotNull(srv.WaitFor(Function(p) p.Value("Filter\Id") = "MATCHING" AndAlso p.Value("Values\State") = "NOLICENSE"))
                Threading.Thread.Sleep(6000)
                SyncLock srv.Received
                    Assert.Equal(1, srv.Received.Where(Function(p) p.Value("Command") = "GetId").Count)
                    Assert.DoesNotContain(srv.Received, Function(p) p.Value("Command") = "Monitor" OrElse p.Value("Command") = "Host")
                End SyncLock
            Finally
                prog.Kill()
            End Try
        End Using
    End Sub

    Private Shared Function NewCall(sId As String, sValues As String) As clsCall
        Return New clsCall With {.Id = sId, .Packet = New dbPacket("Call", sValues)}
    End Function

    <Fact> Public Sub PairsAPbxCallWithItsRecorderCallOnly()
        scSession = New Session
        ' The service's settings when SYSTEMPAGE MATCHING names none.
        gMatchOnce = True
        gDoubleMatch = True
        ' No channels: calls of other equipment are scored on direction, numbers and times.
        Channels = New Entities
        Calls = {NewCall("c1", "EquipmentId=E1,Direction=I,CallerContact.Tel=0612345678,CalledContact.Tel=201"),
                 NewCall("c2", "EquipmentId=R1,Direction=I,CallerContact.Tel=0612345678,CalledContact.Tel=201"),
                 NewCall("c3", "EquipmentId=R1,Direction=O,CallerContact.Tel=202,CalledContact.Tel=0699999999"),
                 NewCall("c4", "EquipmentId=E1,Direction=I,CallerContact.Tel=0612345678,CalledContact.Tel=203")}
        Timer1_Timer(Nothing)
        Assert.True(Calls(0).Matched AndAlso Calls(1).Matched)
        Assert.Equal(Calls(0).BackColor, Calls(1).BackColor)
        Assert.NotEqual(Color.White, Calls(0).BackColor)
        Assert.False(Calls(2).Matched)
        Assert.False(Calls(3).Matched)

        ' A channel range: the trunk and the channel must stand at the same place in their ranges.
        Channels.Add(New dbPacket("CHANNEL", "Id=ch1,LoTrunk=10,HiTrunk=19,LoChannel=1,HiChannel=10,Exact=1"))
        Calls = {NewCall("t1", "EquipmentId=E1,Direction=I,Trunk=T12,CallerContact.Tel=0612345678"),
                 NewCall("r1", "EquipmentId=R1,Direction=I,Channel=5"),
                 NewCall("r2", "EquipmentId=R1,Direction=I,Channel=3")}
        Timer1_Timer(Nothing)
        Assert.True(Calls(0).Matched AndAlso Calls(2).Matched)
        Assert.False(Calls(1).Matched)
    End Sub
End Class
