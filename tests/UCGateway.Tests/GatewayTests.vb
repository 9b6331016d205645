Imports System.Net.Sockets
Imports Microsoft.Rtc.Signaling
Imports UCClient
Imports Xunit

''' <summary>The server the gateway tests share.</summary>
Public Class GatewayServer
    Inherits UcServer
    ''' <summary>
    ''' Hands UcServer this fixture's own port and name, so the gateway tests run against a server
    ''' of their own; the tests reach it through srv.Port.
    ''' </summary>
    Public Sub New()
        MyBase.New(22480, "uc_srv3_gateway")
    End Sub
End Class

''' <summary>
''' xUnit builds one GatewayServer and passes that same instance to every test of this class, so
''' entities one test creates stay for the others; each test therefore works on its own extensions
''' (201 and 202, then 301).
''' </summary>
Public Class GatewayTests
    Implements IClassFixture(Of GatewayServer)
    ''' <summary>
    ''' Spliced right after the root element name of each CSTA request, so the gateway reads the
    ''' request in the ECMA-323 CSTA namespace; the leading space keeps it apart from the element
    ''' name.
    ''' </summary>
    Private Const Csta As String = " xmlns='http://www.ecma-international.org/standards/ecma-323/csta/ed3'"
    Private ReadOnly srv As GatewayServer

    Public Sub New(f As GatewayServer)
        srv = f
    End Sub

    <Fact> Public Sub WithoutTheOcsLicenceThePageShowsNoLicense()
        srv.Create("SystemPage", "<Id>OCS</Id><Name>OCS</Name>")
        ' The gateway runs as a separate process pointed at the fixture's server; the Finally
        ' kills it even when an assert fails, so it does not outlive the test.
        Dim prog As Process = UcServer.StartProgram("UCGateway.exe", "-debug -Server=127.0.0.1:" & srv.Port)
        Try
            ' Page asks the server again on each call, so the wait below sees whatever state the
            ' gateway has written by then; 30 is the limit handed to WaitUntil.
            Dim Page = Function() srv.Admin.Request("<Command>Get</Command><Entity>SystemPage</Entity><Id>OCS</Id>")
            Assert.True(UcServer.WaitUntil(Function() Page().Contains("<State>NOLICENSE</State>"), 30))
            Assert.Contains("<Text>No license found</Text>", Page())
            ' The gateway's login is expected to show in the server's sessions under the
            ' application name UCGateway.
            Assert.Contains("<Application>UCGateway</Application>", srv.Admin.Request("<Command>Get</Command><Entity>Session</Entity>"))
        Finally
            prog.Kill()
        End Try
    End Sub

    ''' <summary>
    ''' Gathers the bodies of all SIP messages read from the front end across calls of EventCame;
    ''' xUnit makes a new test-class instance per test, so it starts empty in each test.
    ''' </summary>
    Private m_Events As String = ""

    ''' <summary>Keeps the CSTA events that reach the front end in m_Events until one holds the text.</summary>
    Private Function EventCame(fe As TcpClient, sText As String) As Boolean
        ' Each poll reads at most one message, and only when bytes are waiting, so the read never
        ' blocks the poll. Text read while waiting for one event stays in m_Events, so a later
        ' call also matches an event that arrived earlier, such as a ConnectionClearedEvent read
        ' during another wait.
        Return UcServer.WaitUntil(Function()
                                      If fe.Available > 0 Then m_Events &= SipMessageData.Read(fe.GetStream).GetMessageBodyString
                                      Return m_Events.Contains(sText)
                                  End Function)
    End Function

    <Fact> Public Sub CstaRequestsBecomeUcCommandsAndUcStatesCstaEvents()
        ' The returned ids are placed into later packets as EquipmentId and DeviceId.
        Dim sEq As String = srv.Create("Equipment", "<Name>E</Name><ClassType>EP</ClassType>")
        Dim d201 As String = srv.Create("Device", "<ShortName>201</ShortName><ClassType>DE</ClassType><EquipmentId>" & sEq & "</EquipmentId>")
        ' Extension 202 is marked Analog; the GetCSTAFeatures checks below expect holdCall for 201
        ' and not for 202.
        srv.Create("Device", "<ShortName>202</ShortName><ClassType>DE</ClassType><Analog>1</Analog><EquipmentId>" & sEq & "</EquipmentId>")
        ' The PBX's host: the server relays the gateway's commands to it, and its events reach the gateway's monitors.
        Using h As Client = srv.Service("Tel")
            ' Binds each extension to a host id; the MakeCall relayed later must carry H201 for
            ' device 201.
            h.Request("<Command>Host</Command><Entity>Device</Entity><Hosts><Host><ShortName>201</ShortName><HostId>H201</HostId></Host><Host><ShortName>202</ShortName><HostId>H202</HostId></Host></Hosts>")
            ' scSession and gDevices are not declared in this test; they are filled here, before
            ' the first CSTA request is processed.
            scSession = New Session
            Assert.True(scSession.AutoConnect("127.0.0.1:" & srv.Port, "Tests", "system", "SYSTEM_PASSWORD_PLACEHOLDER", "").Success)
            gDevices = scSession.dbGetEntities("DEVICE")
            ' The front end's SIP session (through the signalling stand-in), as the gateway keeps it.
            Dim l As New SignalingListener(0)
            Dim sig As SignalingSession = Nothing
            ' The handler only stores the session; the wait below polls until the INVITE written
            ' next has produced it.
            AddHandler l.SessionReceived, Sub(o, e) sig = e.Session
            l.Start()
            Dim fe As New TcpClient("127.0.0.1", l.Port)
            ' A minimal INVITE with a From header and an empty body is enough for the listener to
            ' raise SessionReceived.
            Dim d() As Byte = SipMessageData.Format("INVITE sip:gateway SIP/2.0", "", New Byte() {}, "From: <sip:alice@example>" & vbCrLf)
            fe.GetStream.Write(d, 0, d.Length)
            Assert.True(UcServer.WaitUntil(Function() sig IsNot Nothing))
            ' The session is wrapped and registered in Sessions before Accept is called.
            Dim ocs As New ocsSession(sig)
            Sessions.Add(ocs)
            sig.Accept()
            ' Reading the 200 here also takes it off the stream, so the reads in EventCame see
            ' only what follows it.
            Assert.StartsWith("SIP/2.0 200", SipMessageData.Read(fe.GetStream).StartLine)

            Assert.Contains("<systemStatus>normal</systemStatus>", ProcessSipMessage("<RequestSystemStatus" & Csta & "/>", ocs))
            ' The private data names the device whose features are asked for: the digital 201
            ' lists holdCall, the analog 202 does not.
            Assert.Contains("<holdCall />", ProcessSipMessage("<GetCSTAFeatures" & Csta & "><extensions><privateData><private>tel:201</private></privateData></extensions></GetCSTAFeatures>", ocs))
            Assert.DoesNotContain("<holdCall />", ProcessSipMessage("<GetCSTAFeatures" & Csta & "><extensions><privateData><private>tel:202</private></privateData></extensions></GetCSTAFeatures>", ocs))

            ' The cross-reference id is OCG- plus the bare extension; the phone-context parameter
            ' after the semicolon is not part of it.
            Assert.Contains("<monitorCrossRefID>OCG-201</monitorCrossRefID>", ProcessSipMessage("<MonitorStart" & Csta & "><monitorObject><deviceObject>tel:201;phone-context=enterprise</deviceObject></monitorObject></MonitorStart>", ocs))
            ' A device started again keeps its neighbours apart in the session's list.
            ProcessSipMessage("<MonitorStart" & Csta & "><monitorObject><deviceObject>tel:202</deviceObject></monitorObject></MonitorStart>", ocs)
            ProcessSipMessage("<MonitorStart" & Csta & "><monitorObject><deviceObject>tel:201;phone-context=enterprise</deviceObject></monitorObject></MonitorStart>", ocs)
            ' Devices is a comma-delimited list with a comma at each end: after 201 and 202 it is
            ' ",201,202,", and starting 201 again moves it to the end as ",202,201," without
            ' duplicating it or merging with 202.
            Assert.Equal(",202,201,", ocs.Devices)
            Assert.Contains("MakeCallResponse", ProcessSipMessage("<MakeCall" & Csta & "><callingDevice>tel:201</callingDevice><calledDirectoryNumber>tel:202</calledDirectoryNumber></MakeCall>", ocs))
            ' Waits for the packet relayed to the host: the host id H201 replaces tel:201, and the
            ' destination arrives as the bare 202.
            Dim m As String = h.Receive("<Command>MakeCall</Command>")
            Assert.Contains("<HostId>H201</HostId>", m)
            Assert.Contains("<Destination>202</Destination>", m)
            Assert.True(EventCame(fe, "<OriginatedEvent"))

            ' The host adds connection k1 on device 201; the wait below polls until the server has
            ' given it a CallId, before any call command refers to k1.
            h.Send("<Packet Type=""Event""><Event>Add</Event><Entity>Connection</Entity><Id>k1</Id><Values><DeviceId>" & d201 & "</DeviceId><State>CONNECTED</State><HostCallId>X1</HostCallId></Values></Packet>")
            Assert.True(UcServer.WaitUntil(Function() srv.Admin.Request("<Command>Get</Command><Entity>Connection</Entity><Id>k1</Id>").Contains("<CallId>")))
            ' Each entry holds the CSTA request, the element that wraps the call in it, and the
            ' command the host should receive, in that order, split on commas.
            For Each a In {"AnswerCall,callToBeAnswered,Answer", "HoldCall,callToBeHeld,Hold", "RetrieveCall,callToBeRetrieved,Unhold", "ClearConnection,connectionToBeCleared,Hangup"}
                Dim s() As String = a.Split(","c)
                ' For "HoldCall,callToBeHeld,Hold" this sends a HoldCall whose callToBeHeld
                ' element holds callID k1, and expects a HoldCallResponse back.
                Assert.Contains(s(0) & "Response", ProcessSipMessage("<" & s(0) & Csta & "><" & s(1) & "><callID>k1</callID><deviceID>tel:201</deviceID></" & s(1) & "></" & s(0) & ">", ocs))
                ' The CSTA callID k1 is passed on to the host unchanged as the Id.
                Assert.Contains("<Id>k1</Id>", h.Receive("<Command>" & s(2) & "</Command>"))
            Next
            Assert.True(EventCame(fe, "<ConnectionClearedEvent"))
            ' Its response is not checked; the relayed TransferBlind must carry 203 without the
            ' tel: prefix.
            ProcessSipMessage("<SingleStepTransferCall" & Csta & "><activeCall><callID>k1</callID></activeCall><transferredTo>tel:203</transferredTo></SingleStepTransferCall>", ocs)
            Assert.Contains("<Destination>203</Destination>", h.Receive("<Command>TransferBlind</Command>"))
            Assert.Contains("SetForwardingResponse", ProcessSipMessage("<SetForwarding" & Csta & "><device>tel:201</device><forwardDN>tel:204</forwardDN></SetForwarding>", ocs))
            ' Forwarding becomes a Feature command named Forward, with the bare forward number 204
            ' as its State.
            Dim f As String = h.Receive("<Command>Feature</Command>")
            Assert.Contains("<Feature>Forward</Feature>", f)
            Assert.Contains("<State>204</State>", f)
            Assert.True(EventCame(fe, "<ForwardingEvent"))

            ' A call ringing on the monitored device comes to the front end as a DeliveredEvent, with the caller the
            ' server's Call holds.
            h.Send("<Packet Type=""Event""><Event>Add</Event><Entity>Connection</Entity><Id>k2</Id><Values><DeviceId>" & d201 & "</DeviceId><State>RINGING</State><HostCallId>X2</HostCallId><Caller><Tel>0612345678</Tel></Caller><Called><Tel>201</Tel></Called></Values></Packet>")
            ' Waits for the caller's number, then checks that the last XML document received, the
            ' text after the final "<?xml", is a DeliveredEvent, so the number arrived in that
            ' event.
            Assert.True(EventCame(fe, "<deviceIdentifier>tel:0612345678"))
            Assert.Contains("<DeliveredEvent", m_Events.Substring(m_Events.LastIndexOf("<?xml")))

            ' Stopping by cross-reference id OCG-201 drops 201 and leaves ",202," in the list.
            Assert.Contains("MonitorStopResponse", ProcessSipMessage("<MonitorStop" & Csta & "><monitorCrossRefID>OCG-201</monitorCrossRefID></MonitorStop>", ocs))
            Assert.Equal(",202,", ocs.Devices)
            ' The front end connection, the listener and the session are closed before the host
            ' client is disposed by the Using.
            fe.Close()
            l.Stop()
            scSession.Close()
        End Using
    End Sub

    <Fact> Public Sub ADialledPauseStaysInTheMakeCallDestination()
        Dim sEq As String = srv.Create("Equipment", "<Name>P</Name><ClassType>EP</ClassType>")
        srv.Create("Device", "<ShortName>301</ShortName><ClassType>DE</ClassType><EquipmentId>" & sEq & "</EquipmentId>")
        Using h As Client = srv.Service("Tel")
            h.Request("<Command>Host</Command><Entity>Device</Entity><Hosts><Host><ShortName>301</ShortName><HostId>H301</HostId></Host></Hosts>")
            scSession = New Session
            Assert.True(scSession.AutoConnect("127.0.0.1:" & srv.Port, "Tests", "system", "SYSTEM_PASSWORD_PLACEHOLDER", "").Success)
            gDevices = scSession.dbGetEntities("DEVICE")
            ' sipMakeCall is called directly; the comma for a dialled pause must reach the host
            ' unchanged in the destination.
            sipMakeCall("301", "9,0612345678")
            Assert.Contains("<Destination>9,0612345678</Destination>", h.Receive("<Command>MakeCall</Command>"))
            scSession.Close()
        End Using
    End Sub
End Class
