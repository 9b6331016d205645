Imports System.Net.Sockets
Imports Microsoft.Rtc.Signaling
Imports UCClient
Imports Xunit

Public Class GatewayTests
    Private Const Csta As String = " xmlns='http://www.ecma-international.org/standards/ecma-323/csta/ed3'"

    <Fact> Public Sub WithoutTheOcsLicenceThePageShowsNoLicense()
        Using srv As New FakeUcServer
            Dim prog As Process = FakeUcServer.StartProgram("UCGateway.exe", "-debug -Server=127.0.0.1:" & srv.Port)
            Try
                Assert.Equal("UCGateway", srv.WaitFor("LoginService").Value("Application"))
                Assert.Equal("OCS", srv.WaitFor("RequestResource").Value("Resource"))
                Assert.NotNull(srv.WaitFor(Function(p) p.Value("Filter\Id") = "OCS" AndAlso p.Value("Values\Text") = "No license found"))
                Assert.NotNull(srv.WaitFor(Function(p) p.Value("Filter\Id") = "OCS" AndAlso p.Value("Values\State") = "NOLICENSE"))
                SyncLock srv.Received
                    Assert.DoesNotContain(srv.Received, Function(p) p.Value("Command") = "Host")
                End SyncLock
            Finally
                prog.Kill()
            End Try
        End Using
    End Sub

    ''' <summary>The first command the gateway sent for this entity and command.</summary>
    Private Shared Function Sent(srv As FakeUcServer, sEntity As String, sCommand As String) As dbPacket
        Return srv.WaitFor(Function(p) p.Value("Entity") = sEntity AndAlso p.Value("Command") = sCommand)
    End Function

    ''' <summary>The server's devices: 201, and 202 an analog one; a ShortName filter picks one.</summary>
    Private Shared Function Devices(p As dbPacket) As dbPacket
        If p.Value("Command") <> "Get" OrElse p.Value("Entity") <> "DEVICE" Then Return Nothing
        Dim sRows As String = ""
        For Each s In {"<DEVICE><Id>d201</Id><ShortName>201</ShortName></DEVICE>", "<DEVICE><Id>d202</Id><ShortName>202</ShortName><Analog>1</Analog></DEVICE>"}
            If Not p.HasValue("Filter\ShortName") OrElse s.Contains("<ShortName>" & p.Value("Filter\ShortName") & "<") Then sRows &= s
        Next
        Return UCDatabase.StringToPacket("<Packet><Result>SUCCESS</Result><Entities>" & sRows & "</Entities></Packet>")
    End Function

    Private m_Events As String = ""

    ''' <summary>Keeps the CSTA events that reach the front end in m_Events until one holds the text.</summary>
    Private Function EventCame(fe As TcpClient, sText As String) As Boolean
        Return FakeUcServer.WaitUntil(Function()
                                          If fe.Available > 0 Then m_Events &= SipMessageData.Read(fe.GetStream).GetMessageBodyString
                                          Return m_Events.Contains(sText)
                                      End Function)
    End Function

    <Fact> Public Sub CstaRequestsBecomeUcCommandsAndUcStatesCstaEvents()
        Using srv As New FakeUcServer With {.Reply = AddressOf Devices}
            scSession = New Session
            Assert.True(scSession.Connect("127.0.0.1:" & srv.Port).Success)
            gDevices = scSession.dbGetEntities("DEVICE")
            ' The front end's SIP session (through the signalling stand-in), as the gateway keeps it.
            Dim l As New SignalingListener(0)
            Dim sig As SignalingSession = Nothing
            AddHandler l.SessionReceived, Sub(o, e) sig = e.Session
            l.Start()
            Dim fe As New TcpClient("127.0.0.1", l.Port)
            Dim d() As Byte = SipMessageData.Format("INVITE sip:gateway SIP/2.0", "", New Byte() {}, "From: <sip:alice@example>" & vbCrLf)
            fe.GetStream.Write(d, 0, d.Length)
            Assert.True(FakeUcServer.WaitUntil(Function() sig IsNot Nothing))
            Dim ocs As New ocsSession(sig)
            Sessions.Add(ocs)
            sig.Accept()
            Assert.StartsWith("SIP/2.0 200", SipMessageData.Read(fe.GetStream).StartLine)

            Assert.Contains("<systemStatus>normal</systemStatus>", ProcessSipMessage("<RequestSystemStatus" & Csta & "/>", ocs))
            Assert.Contains("<holdCall />", ProcessSipMessage("<GetCSTAFeatures" & Csta & "><extensions><privateData><private>tel:201</private></privateData></extensions></GetCSTAFeatures>", ocs))
            Assert.DoesNotContain("<holdCall />", ProcessSipMessage("<GetCSTAFeatures" & Csta & "><extensions><privateData><private>tel:202</private></privateData></extensions></GetCSTAFeatures>", ocs))

            Assert.Contains("<monitorCrossRefID>OCG-201</monitorCrossRefID>", ProcessSipMessage("<MonitorStart" & Csta & "><monitorObject><deviceObject>tel:201;phone-context=enterprise</deviceObject></monitorObject></MonitorStart>", ocs))
            Dim m As dbPacket = Sent(srv, "CONNECTION", "Monitor")
            Assert.Equal("OCG-201", m.Value("MonitorId"))
            Assert.Equal("d201", m.Value("Filter\DeviceId"))

            Assert.Contains("MakeCallResponse", ProcessSipMessage("<MakeCall" & Csta & "><callingDevice>tel:201</callingDevice><calledDirectoryNumber>tel:202</calledDirectoryNumber></MakeCall>", ocs))
            Assert.Equal("202", Sent(srv, "DEVICE", "MakeCall").Value("Destination"))
            Assert.True(EventCame(fe, "<OriginatedEvent"))
            For Each a In {"AnswerCall,callToBeAnswered,Answer", "HoldCall,callToBeHeld,Hold", "RetrieveCall,callToBeRetrieved,Unhold", "ClearConnection,connectionToBeCleared,Hangup"}
                Dim s() As String = a.Split(","c)
                Assert.Contains(s(0) & "Response", ProcessSipMessage("<" & s(0) & Csta & "><" & s(1) & "><callID>k1</callID><deviceID>tel:201</deviceID></" & s(1) & "></" & s(0) & ">", ocs))
                Assert.Equal("k1", Sent(srv, "CONNECTION", s(2)).Value("Id"))
            Next
            Assert.True(EventCame(fe, "<ConnectionClearedEvent"))
            ProcessSipMessage("<SingleStepTransferCall" & Csta & "><activeCall><callID>k1</callID></activeCall><transferredTo>tel:203</transferredTo></SingleStepTransferCall>", ocs)
            Assert.Equal("203", Sent(srv, "CONNECTION", "TransferBlind").Value("Destination"))
            Assert.Contains("SetForwardingResponse", ProcessSipMessage("<SetForwarding" & Csta & "><device>tel:201</device><forwardDN>tel:204</forwardDN></SetForwarding>", ocs))
            Dim f As dbPacket = Sent(srv, "DEVICE", "Feature")
            Assert.Equal("Forward", f.Value("Feature"))
            Assert.Equal("204", f.Value("State"))
            Assert.True(EventCame(fe, "<ForwardingEvent"))

            ' A ringing connection of the monitored device comes to the front end as a DeliveredEvent.
            srv.Send("<Packet Type=""Event""><Event>ADD</Event><MonitorId>OCG-201</MonitorId><Id>k2</Id><Values><Id>k2</Id><State>RINGING</State><Call><CallerContact><Tel>0612345678</Tel></CallerContact><CalledContact><Tel>201</Tel></CalledContact></Call></Values></Packet>")
            Assert.True(EventCame(fe, "<DeliveredEvent"))

            Assert.Contains("MonitorStopResponse", ProcessSipMessage("<MonitorStop" & Csta & "><monitorCrossRefID>OCG-201</monitorCrossRefID></MonitorStop>", ocs))
            Assert.Equal("OCG-201", Sent(srv, "Session", "MonitorEnd").Value("MonitorId"))
            fe.Close()
            l.Stop()
        End Using
    End Sub
End Class
