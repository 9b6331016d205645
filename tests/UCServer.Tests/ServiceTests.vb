Imports System.Runtime.Serialization.Json
Imports Microsoft.ServiceBus.Messaging
Imports Xunit

''' <summary>Messages, chat threads, statistics, federation and the online relay, through the running server.</summary>
<Collection("Server")>
Public Class ServiceTests

  ''' <summary>
  ''' The fixture parameter ties this class to the collection's shared server. Nothing of it is
  ''' kept.
  ''' </summary>
  Public Sub New(f As ServerFixture)
  End Sub

  ''' <summary>A device of that short name, hosted by h logged in as a service; returns its Id.</summary>
  Friend Shared Function HostDevice(h As Client, iPort As Integer, sShortName As String) As String
    Dim sDev As String
    ' The device is created over a separate system connection, so h stays free to log in as a
    ' service.
    Using a As New Client(iPort)
      a.Login("system", "SYSTEM_PASSWORD_PLACEHOLDER")
      sDev = Client.Value(a.Request("<Command>Create</Command><Entity>Device</Entity><Values><ShortName>" & sShortName & "</ShortName><ClassType>DE</ClassType></Values>"), "Id")
    End Using
    ' The service password hashes the upper-cased "Tel:SVC:" followed by the session Id. It must
    ' be the Id of h's own connection, so it is fetched on h before LoginService.
    Dim sSid As String = Client.Value(h.Request("<Command>GetId</Command><Entity>Session</Entity>"), "SessionId")
    h.Request("<Command>LoginService</Command><Application>Tel</Application><Password>" & UCClient.Common.EncodeHash(UCase("Tel:SVC:" & sSid)) & "</Password>")
    ' The host pairs the short name with its own id, "H" followed by the short name: HostDevice(h,
    ' port, "621") hosts it as H621.
    h.Request("<Command>Host</Command><Entity>Device</Entity><Hosts><Host><ShortName>" & sShortName & "</ShortName><HostId>H" & sShortName & "</HostId></Host></Hosts>")
    Return sDev
  End Function

  ''' <summary>Asks until the answer holds sMark (at most 25 s).</summary>
  Private Shared Function AskUntil(c As Client, sRequest As String, sMark As String) As String
    Dim sAnswer As String = ""
    ' Fifty tries 500 ms apart give the 25 s. The last answer is returned even if it never held
    ' sMark, which leaves the caller's assertion to report the failure.
    For i As Integer = 1 To 50
      sAnswer = c.Request(sRequest)
      If sAnswer.Contains(sMark) Then Exit For
      Threading.Thread.Sleep(500)
    Next
    Return sAnswer
  End Function

  <Fact> Public Sub MessageGoesToTheInboxOfTheUserAndReachesTheUsersSession()
    SessionTests.CreateUser("erin", "pw3", "10000000-1000-1000-1000-100000000c01")
    SessionTests.CreateUser("fred", "pw4", "10000000-1000-1000-1000-100000000c01")
    Using e As New Client, f As New Client
      e.Login("erin", "pw3")
      Dim sFred As String = Client.Value(f.Login("fred", "pw4"), "UserId")
      ' The monitor is opened before the message is sent, so the event for the new message reaches
      ' f's session and is not missed.
      f.Request("<Command>Monitor</Command><Entity>Message</Entity><MonitorId>FM</MonitorId><Filter><UserId>" & sFred & "</UserId></Filter>")
      Assert.Contains("<Result>SUCCESS</Result>", e.Request("<Command>CreateAndSend</Command><Entity>Message</Entity><Values><Destination>fred</Destination><Body>Hello Fred</Body></Values>"))
      Dim sEvent As String = f.Receive("<MonitorId>FM</MonitorId>")
      Assert.Contains("<Body>Hello Fred</Body>", sEvent)
      Assert.Contains("<Unread>1</Unread>", sEvent)
      ' The event carries the FolderId of the inbox it landed in, and that folder is checked to be
      ' of class FI.
      Assert.Contains("<ClassType>FI</ClassType>", f.Request("<Command>Get</Command><Entity>Folder</Entity><Id>" & Client.Value(sEvent, "FolderId") & "</Id>"))
      ' A destination that names no user is refused with NODESTINATION.
      Assert.Contains("<ErrorCode>NODESTINATION</ErrorCode>", e.Request("<Command>CreateAndSend</Command><Entity>Message</Entity><Values><Destination>nobody</Destination><Body>x</Body></Values>"))
    End Using
  End Sub

  <Fact> Public Sub ChatThreadMakesAnEntryForBothUsersAndCarriesItsMessages()
    SessionTests.CreateUser("gina", "pw5", "10000000-1000-1000-1000-100000000c01")
    SessionTests.CreateUser("hank", "pw6", "10000000-1000-1000-1000-100000000c01")
    Using g As New Client, h As New Client
      Dim sGina As String = Client.Value(g.Login("gina", "pw5"), "UserId")
      Dim sHank As String = Client.Value(h.Login("hank", "pw6"), "UserId")
      Dim sThread As String = Client.Value(g.Request("<Command>Create</Command><Entity>Chat</Entity><Values><ClassType>MB</ClassType><UserId>" & sGina &
                                                     "</UserId><OtherUserId>" & sHank & "</OtherUserId></Values>"), "Id")
      ' The member entries of class MC may land after the Create reply, so h asks until both users
      ' are counted.
      Dim sMembers As String = AskUntil(h, "<Command>Get</Command><Entity>Chat</Entity><Filter><ThreadChatId>" & sThread & "</ThreadChatId><ClassType>MC</ClassType></Filter>", "<Count>2</Count>")
      Assert.Contains("<UserId>" & sHank & "</UserId>", sMembers)
      Assert.Contains("<UserId>" & sGina & "</UserId>", sMembers)
      Threading.Thread.Sleep(1100)   ' the thread's SyncTime (to the second) moves on
      ' The monitor is opened after the pause, so the SyncTime change it reports comes from the
      ' new message.
      h.Request("<Command>Monitor</Command><Entity>Chat</Entity><MonitorId>HC</MonitorId><Filter><ThreadChatId>" & sThread & "</ThreadChatId></Filter>")
      g.Request("<Command>Create</Command><Entity>Chat</Entity><Values><ClassType>MM</ClassType><UserId>" & sGina & "</UserId><ThreadChatId>" & sThread & "</ThreadChatId><Body>Hi Hank</Body></Values>")
      Assert.Contains("<Body>Hi Hank</Body>", h.Receive("<ClassType>MM</ClassType>"))
      ' If the thread's own change event arrived before the MM message, Receive takes it from
      ' Events instead of waiting for it.
      Assert.Contains("<Changes>SyncTime</Changes>", h.Receive("<Id>" & sThread & "</Id>"))
    End Using
  End Sub

  <Fact> Public Sub StatisticCountsConnectionsAsTheyComeAndGo()
    Using a As New Client, h As New Client
      a.Login("system", "SYSTEM_PASSWORD_PLACEHOLDER")
      ' h hosts device "621" as a service. The Connection events it sends below feed the
      ' statistic.
      Dim sDev As String = HostDevice(h, ServerFixture.Port, "621")
      Dim sStat As String = Client.Value(a.Request("<Command>Create</Command><Entity>Statistic</Entity><Values><Name>Calls</Name><Entity>Connection</Entity>" &
                                                   "<Calculation>COUNT</Calculation><Filter><DeviceId>" & sDev & "</DeviceId></Filter></Values>"), "Id")
      ' Before anything monitors the statistic it has no value yet, so GetValue gives NOTREADY.
      ' MonitorValue then answers with the starting count of 0.
      Assert.Contains("<ErrorCode>NOTREADY</ErrorCode>", a.Request("<Command>GetValue</Command><Entity>Statistic</Entity><Id>" & sStat & "</Id>"))
      Assert.Contains("<Value>0</Value>", a.Request("<Command>MonitorValue</Command><Entity>Statistic</Entity><Id>" & sStat & "</Id><MonitorId>S1</MonitorId>"))
      ' The event is sent raw with no RequestId, so nothing waits for a reply. Its HostId HT1 is
      ' the Id that the Remove below names.
      h.Send("<Packet Type=""Event""><Event>Add</Event><Entity>Connection</Entity><HostId>HT1</HostId><Values><DeviceId>" & sDev & "</DeviceId><State>RINGING</State></Values></Packet>")
      Assert.Contains("<Value>1</Value>", a.Receive("<MonitorId>S1</MonitorId>"))
      Assert.Contains("<Value>1</Value>", a.Request("<Command>GetValue</Command><Entity>Statistic</Entity><Id>" & sStat & "</Id>"))
      h.Send("<Packet Type=""Event""><Event>Remove</Event><Entity>Connection</Entity><Id>HT1</Id></Packet>")
      ' Removing the connection brings the count back to 0 and pushes another S1 event.
      Assert.Contains("<Value>0</Value>", a.Receive("<MonitorId>S1</MonitorId>"))
    End Using
  End Sub

  <Fact> Public Sub FederationIsRefusedWithoutAFederationLicence()
    Using a As New Client
      a.Login("system", "SYSTEM_PASSWORD_PLACEHOLDER")
      ' The federation page is turned on for one domain, and a peer of another domain is added.
      ' Without the licence, the page's State may only reach NOLICENSE some time after these
      ' replies, hence AskUntil.
      a.Request("<Command>Create</Command><Entity>SystemPage</Entity><Values><Id>FEDERATION</Id><Active>1</Active><Domain>A.EXAMPLE</Domain></Values>")
      a.Request("<Command>Create</Command><Entity>Federation</Entity><Values><Mode>Direct</Mode><Server>127.0.0.1:22160</Server><Domain>B.EXAMPLE</Domain></Values>")
      Assert.Contains("<State>NOLICENSE</State>", AskUntil(a, "<Command>Get</Command><Entity>SystemPage</Entity><Id>FEDERATION</Id>", "<State>NOLICENSE</State>"))
    End Using
  End Sub

  <Fact> Public Sub OnlineRelayMakesAClientsReplyQueueASession()
    ' The same connection string serves both queue clients and the namespace manager below.
    Const sEndpoint As String = "Endpoint=sb://messaging-bus.example/"
    Using a As New Client
      a.Login("system", "SYSTEM_PASSWORD_PLACEHOLDER")
      a.Request("<Command>Create</Command><Entity>SystemPage</Entity><Values><Id>ONLINE</Id><Active>1</Active></Values>")
      ' Once the page is CONNECTED it carries an OnlineKey. The key names the server's request
      ' queue, and the key with ".t1" appended names the reply queue.
      Dim sKey As String = Client.Value(AskUntil(a, "<Command>Get</Command><Entity>SystemPage</Entity><Id>ONLINE</Id>", "<State>CONNECTED</State>"), "OnlineKey")
      Assert.NotEqual("", sKey)
      Dim oAnswers As New Concurrent.BlockingCollection(Of String)
      Dim oReply As QueueClient = QueueClient.CreateFromConnectionString(sEndpoint, sKey & ".t1")
      ' Replies arrive on the message pump's thread and are handed to the test through the
      ' blocking collection. Each body is read with the same JSON string serializer used to send.
      oReply.OnMessage(Sub(m) oAnswers.Add(m.GetBody(Of String)(New DataContractJsonSerializer(GetType(String)))))
      ' The login is sent as a JSON-serialized string whose ReplyToSessionId names the reply
      ' queue. The "t1" after the key turns up as the Host of the session the server makes for
      ' this client.
      Dim oMessage As New BrokeredMessage("<Packet><RequestId>O1</RequestId><Command>Login</Command><User>system</User><Password>SYSTEM_PASSWORD_PLACEHOLDER</Password></Packet>",
                                          New DataContractJsonSerializer(GetType(String))) With {.ReplyToSessionId = sKey & ".t1"}
      QueueClient.CreateFromConnectionString(sEndpoint, sKey).SendAsync(oMessage).Wait()
      Dim sAnswer As String = ""
      ' TryTake waits up to 15 s and gives False if no reply came.
      Assert.True(oAnswers.TryTake(sAnswer, 15000))
      Assert.Contains("<RequestId>O1</RequestId><Result>SUCCESS</Result>", sAnswer)
      ' The SessionId in the relayed reply must equal the Id of the session whose Host is t1.
      Assert.Contains("<SessionId>" & Client.Value(a.Request("<Command>Get</Command><Entity>Session</Entity><Filter><Host>t1</Host></Filter>"), "Id") & "</SessionId>", sAnswer)
      oReply.Close()
      Dim oQueues As Microsoft.ServiceBus.NamespaceManager = Microsoft.ServiceBus.NamespaceManager.CreateFromConnectionString(sEndpoint)
      ' Both queues are deleted once the reply client is closed, so a later run creates them anew.
      oQueues.DeleteQueue(sKey & ".t1")
      oQueues.DeleteQueue(sKey)
    End Using
  End Sub
End Class
