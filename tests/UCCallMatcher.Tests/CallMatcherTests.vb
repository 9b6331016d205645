Imports System.Drawing
Imports UCClient
Imports Xunit

''' <summary>
''' Each test drives the matcher through module-level globals and a direct call to its timer
''' handler, or runs the real program against a test UcServer.
''' </summary>
Public Class CallMatcherTests
    <Fact> Public Sub WithoutTheMatchingLicenceItSaysSoAndStaysIdle()
        ' The MATCHING system page exists, but no licence is created, so the program has nothing
        ' to enable matching with.
        Using srv As New UcServer(22470, "uc_srv3_matcher")
            srv.Create("SystemPage", "<Id>MATCHING</Id><Name>Call matching</Name>")
            Dim prog As Process = UcServer.StartProgram("UCCallMatcher.exe", "-debug -Server=127.0.0.1:" & srv.Port)
            Try
                Dim Page = Function() srv.Admin.Request("<Command>Get</Command><Entity>SystemPage</Entity><Id>MATCHING</Id>")
                Assert.True(UcServer.WaitUntil(Function() Page().Contains("<State>NOLICENSE</State>"), 30))
                Assert.Contains("<Text>No license found</Text>", Page())
                ' After 6 seconds the state must still be NOLICENSE, showing the program stays
                ' idle instead of moving to another state. Splitting on the application tag and
                ' subtracting one counts its occurrences, which must be exactly one session.
                Threading.Thread.Sleep(6000)
                Assert.Contains("<State>NOLICENSE</State>", Page())
                Dim sSessions As String = srv.Admin.Request("<Command>Get</Command><Entity>Session</Entity>")
                Assert.Equal(1, Split(sSessions, "<Application>UC Call Matcher</Application>").Length - 1)
            Finally
                ' Killed in Finally so the program does not outlive a failed assertion.
                prog.Kill()
            End Try
        End Using
    End Sub

    Private Shared Function NewCall(sId As String, sValues As String) As clsCall
        Return New clsCall With {.Id = sId, .Packet = New dbPacket("Call", sValues)}
    End Function

    <Fact> Public Sub PairsAPbxCallWithItsRecorderCallOnly()
        ' The globals are set by hand and Timer1_Timer is called with Nothing to run a single
        ' matching pass.
        scSession = New Session
        ' The service's settings when SYSTEMPAGE MATCHING names none.
        gMatchOnce = True
        gDoubleMatch = True
        ' No channels: calls of other equipment are scored on direction, numbers and times.
        Channels = New Entities
        ' Only c1 (equipment E1) and c2 (equipment R1) agree on direction and on both numbers; c3
        ' runs outbound, and c4 is on c1's own equipment with another called number.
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
        ' T12 stands third in the trunk range 10 to 19 (12 − 10 = 2), and channel 3 stands third
        ' in the channel range 1 to 10 (3 − 1 = 2), so t1 pairs with r2. Channel 5 is at place 4,
        ' so r1 stays unmatched.
        Calls = {NewCall("t1", "EquipmentId=E1,Direction=I,Trunk=T12,CallerContact.Tel=0612345678"),
                 NewCall("r1", "EquipmentId=R1,Direction=I,Channel=5"),
                 NewCall("r2", "EquipmentId=R1,Direction=I,Channel=3")}
        Timer1_Timer(Nothing)
        Assert.True(Calls(0).Matched AndAlso Calls(2).Matched)
        Assert.False(Calls(1).Matched)
    End Sub

    <Fact> Public Sub ACallerNumberThatEndsTheLongOneScoresAboveSixEqualDigits()
        ' c2's number is exactly the last nine digits of c1's. c3 has c1's length and differs only
        ' in its third and fourth digits, so c2 is expected to score higher.
        Dim c1 As clsCall = NewCall("c1", "EquipmentId=E1,Direction=I,CallerContact.Tel=0031612345678,CalledContact.Tel=201")
        Dim iEnds As Integer = CompareCallsFuzzy(c1, NewCall("c2", "EquipmentId=R1,Direction=I,CallerContact.Tel=612345678,CalledContact.Tel=201"))
        Assert.True(iEnds > CompareCallsFuzzy(c1, NewCall("c3", "EquipmentId=R1,Direction=I,CallerContact.Tel=0044612345678,CalledContact.Tel=201")))
    End Sub
End Class
