Imports Xunit

''' <summary>
''' A service hosts devices: a client's command is relayed to it and its answer routed back; its call events keep the
''' live entities, reach the monitors that match, and end in CallHistory and ConnectionHistory.
''' </summary>
<Collection("Server")>
Public Class HostTests

  Public Sub New(f As ServerFixture)
  End Sub

  <Fact> Public Sub HostedCommandsAndCallEventsReachTheirPartiesAndHistory()
    Using a As New Client, h As New Client, c As New Client
      a.Login("system", "SYSTEM_PASSWORD_PLACEHOLDER")
      Dim sEq As String = Client.Value(a.Request("<Command>Create</Command><Entity>Equipment</Entity><Values><Name>E2</Name><ClassType>EP</ClassType></Values>"), "Id")
      Dim sDev As String = Client.Value(a.Request("<Command>Create</Command><Entity>Device</Entity><Values><ShortName>401</ShortName><ClassType>DE</ClassType><EquipmentId>" & sEq & "</EquipmentId></Values>"), "Id")
      a.Request("<Command>Create</Command><Entity>Device</Entity><Values><ShortName>402</ShortName><ClassType>DE</ClassType><EquipmentId>" & sEq & "</EquipmentId></Values>")

      ' The service login's password is built from the session id just handed out: for id X it is
      ' EncodeHash of UCase("Tel:SVC:X"), so the hash only fits this session.
      Dim sSid As String = Client.Value(h.Request("<Command>GetId</Command><Entity>Session</Entity>"), "SessionId")
      h.Request("<Command>LoginService</Command><Application>Tel</Application><Password>" & UCClient.Common.EncodeHash(UCase("Tel:SVC:" & sSid)) & "</Password>")
      ' One row for each Host entry, so binding 401 and 402 gives 2.
      Assert.Contains("<RowsAffected>2</RowsAffected>", h.Request("<Command>Host</Command><Entity>Device</Entity><Hosts><Host><ShortName>401</ShortName><HostId>H401</HostId></Host><Host><ShortName>402</ShortName><HostId>H402</HostId></Host></Hosts>"))

      c.Login("system", "SYSTEM_PASSWORD_PLACEHOLDER")
      ' InitialValues asks for the device's current state at once, which arrives as the INITIAL
      ' event awaited next.
      c.Request("<Command>Monitor</Command><Entity>Device</Entity><MonitorId>D401</MonitorId><Filter><ShortName>401</ShortName></Filter><InitialValues/>")
      Assert.Contains("<Event>INITIAL</Event>", c.Receive("<MonitorId>D401</MonitorId>"))
      ' A second monitor, on the connections of 401, returning all their fields and all fields of
      ' their Call.
      c.Request("<Command>Monitor</Command><Entity>Connection</Entity><MonitorId>C401</MonitorId><Filter><DeviceId>" & sDev & "</DeviceId></Filter><Fields><All/><Call><All/></Call></Fields>")

      ' MakeCall goes to the host with a HostRequestId; its answer comes back to the caller
      c.Send("<Packet><Command>MakeCall</Command><Entity>Device</Entity><Id>" & sDev & "</Id><Destination>402</Destination><RequestId>MC</RequestId></Packet>")
      Assert.Contains("<Result>PENDING</Result>", c.Receive("<RequestId>MC</RequestId>"))
      ' The relayed command carries a HostRequestId; the host answers with it as RequestId, and
      ' the server routes that answer back to c under MC.
      Dim sCommand As String = h.Receive("<Command>MakeCall</Command>")
      Assert.Contains("<HostId>H401</HostId>", sCommand)
      h.Send("<Packet><RequestId>" & Client.Value(sCommand, "HostRequestId") & "</RequestId><Result>SUCCESS</Result></Packet>")
      Assert.Contains("<Result>SUCCESS</Result>", c.Receive("<RequestId>MC</RequestId>"))

      ' The host's call events
      Dim sCall As String = Guid.NewGuid.ToString
      ' The Call is added before the connection, so the CallId in the connection's values refers
      ' to an existing call.
      h.Send("<Packet Type=""Event""><Event>Add</Event><Entity>Call</Entity><Id>" & sCall & "</Id><Values><Direction>Outgoing</Direction><State>CONNECTED</State></Values></Packet>")
      ' The host knows this connection only as HC9; the server gives it its own Id, read back from
      ' the ADD event below.
      h.Send("<Packet Type=""Event""><Event>Add</Event><Entity>Connection</Entity><HostId>HC9</HostId><Values><CallId>" & sCall & "</CallId><DeviceId>" & sDev & "</DeviceId><State>RINGBACK</State><ContactTel>402</ContactTel></Values></Packet>")
      ' The update names the connection by its host id alone, and since only State changes, the
      ' monitor reports Changes State.
      h.Send("<Packet Type=""Event""><Event>Update</Event><Entity>Connection</Entity><HostId>HC9</HostId><Values><State>CONNECTED</State></Values></Packet>")
      Dim sAdd As String = c.Receive("<MonitorId>C401</MonitorId>")
      Assert.Contains("<Event>ADD</Event>", sAdd)
      Assert.Contains("<Direction>Outgoing</Direction>", sAdd)
      Assert.Contains("<Changes>State</Changes>", c.Receive("<MonitorId>C401</MonitorId>"))
      ' The connection reaching CONNECTED shows on the device monitor as 401 going OFFHOOK.
      Assert.Contains("<State>OFFHOOK</State>", c.Receive("<MonitorId>D401</MonitorId>"))
      Dim sConn As String = Client.Value(sAdd, "Id")
      ' Remove takes the host's id HC9 in Id.
      h.Send("<Packet Type=""Event""><Event>Remove</Event><Entity>Connection</Entity><Id>HC9</Id></Packet>")
      Assert.Contains("<Event>REMOVE</Event>", c.Receive("<MonitorId>C401</MonitorId>"))

      ' Gives the server time to write the history of the removed connection before it is read.
      Threading.Thread.Sleep(500)
      Dim sHistory As String = a.Request("<Command>Get</Command><Entity>ConnectionHistory</Entity><Id>" & sConn & "</Id>")
      Assert.Contains("<CallHistoryId>" & sCall & "</CallHistoryId>", sHistory)
      Assert.Contains("<ContactTel>402</ContactTel>", sHistory)
      Assert.Contains("<Direction>Outgoing</Direction>", a.Request("<Command>Get</Command><Entity>CallHistory</Entity><Id>" & sCall & "</Id>"))
      ' Every live connection has now been removed.
      Assert.Equal("0", Client.Value(a.Request("<Command>Count</Command><Entity>Connection</Entity>"), "Count"))
      ' Events of the device monitor on 401 never describe 402, though 402 was the other end of
      ' the call.
      Assert.DoesNotContain(c.Events, Function(e) e.Contains("D401") AndAlso e.Contains("<ShortName>402<"))
    End Using
  End Sub

  <Fact> Public Sub ConnectionsOfOneHostCallShareACallThatEndsInCallHistory()
    Using a As New Client, h As New Client
      a.Login("system", "SYSTEM_PASSWORD_PLACEHOLDER")
      Dim sEq As String = Client.Value(a.Request("<Command>Create</Command><Entity>Equipment</Entity><Values><Name>E3</Name><ClassType>EP</ClassType></Values>"), "Id")
      Dim sDev As String = Client.Value(a.Request("<Command>Create</Command><Entity>Device</Entity><Values><ShortName>411</ShortName><ClassType>DE</ClassType><EquipmentId>" & sEq & "</EquipmentId></Values>"), "Id")
      Dim sSid As String = Client.Value(h.Request("<Command>GetId</Command><Entity>Session</Entity>"), "SessionId")
      h.Request("<Command>LoginService</Command><Application>Tel</Application><Password>" & UCClient.Common.EncodeHash(UCase("Tel:SVC:" & sSid)) & "</Password>")

      ' Like UCTelephony, the host names no Call: two legs carry its call id, a third has none and is known by its parties.
      For Each s In {"L1,DIALING,<HostCallId>C1</HostCallId>", "L1,RINGBACK,<HostCallId>C1</HostCallId><Caller><Tel>411</Tel></Caller><Called><Tel>412</Tel></Called>",
                     "L2,RINGING,<HostCallId>C1</HostCallId><Caller><Tel>411</Tel></Caller><Called><Tel>412</Tel></Called>", "L3,RINGING,<Caller><Tel>0612345678</Tel></Caller><Called><Tel>411</Tel></Called>"}
        ' Each entry is the host's connection id, its state and the extra values, split on commas;
        ' the extras hold no comma.
        Dim v() As String = s.Split(","c)
        h.Send("<Packet Type=""Event""><Event>Update</Event><Entity>Connection</Entity><Id>" & v(0) & "</Id><Values><DeviceId>" & sDev & "</DeviceId><State>" & v(1) & "</State>" & v(2) & "</Values></Packet>")
      Next
      ' CallOf reads the CallId the server gave a connection, looked up by the host's connection
      ' id.
      Dim CallOf = Function(sConn As String) Client.Value(a.Request("<Command>Get</Command><Entity>Connection</Entity><Id>" & sConn & "</Id>"), "CallId")
      ' The updates were sent without waiting, so the server is given time to apply them.
      Threading.Thread.Sleep(500)
      Dim sCall As String = CallOf("L1")
      Assert.Equal(sCall, CallOf("L2"))
      ' L3 carries no HostCallId, so it does not join C1 and gets a Call of its own.
      Assert.NotEqual(sCall, CallOf("L3"))
      Dim sLive As String = a.Request("<Command>Get</Command><Entity>Call</Entity><Id>" & CallOf("L3") & "</Id>")
      ' A call from an outside number to 411 is incoming, with the caller kept as the contact.
      Assert.Contains("<Direction>I</Direction>", sLive)
      Assert.Contains("<CallerContact><Tel>0612345678</Tel></CallerContact>", sLive)

      ' Removing both legs of C1 ends its Call, so the history below shows direction O, called
      ' 412, and the last state reported, L2's RINGING.
      h.Send("<Packet Type=""Event""><Event>Remove</Event><Entity>Connection</Entity><Id>L1</Id></Packet>")
      h.Send("<Packet Type=""Event""><Event>Remove</Event><Entity>Connection</Entity><Id>L2</Id></Packet>")
      Threading.Thread.Sleep(500)
      Dim sHistory As String = a.Request("<Command>Get</Command><Entity>CallHistory</Entity><Id>" & sCall & "</Id>")
      Assert.Contains("<Direction>O</Direction>", sHistory)
      Assert.Contains("<CalledContact><Tel>412</Tel></CalledContact>", sHistory)
      Assert.Contains("<LastState>RINGING</LastState>", sHistory)
      ' The Call entity read after its end reports Count 0.
      Assert.Contains("<Count>0</Count>", a.Request("<Command>Get</Command><Entity>Call</Entity><Id>" & sCall & "</Id>"))
    End Using
  End Sub

  <Fact> Public Sub EndedCallsAreFoundByNumberWithTheirCallsNumbersAndMissedFlag()
    Using a As New Client, h As New Client
      a.Login("system", "SYSTEM_PASSWORD_PLACEHOLDER")
      Dim sEq As String = Client.Value(a.Request("<Command>Create</Command><Entity>Equipment</Entity><Values><Name>E4</Name><ClassType>EP</ClassType></Values>"), "Id")
      Dim sDev As String = Client.Value(a.Request("<Command>Create</Command><Entity>Device</Entity><Values><ShortName>421</ShortName><ClassType>DE</ClassType><EquipmentId>" & sEq & "</EquipmentId></Values>"), "Id")
      Dim sSid As String = Client.Value(h.Request("<Command>GetId</Command><Entity>Session</Entity>"), "SessionId")
      h.Request("<Command>LoginService</Command><Application>Tel</Application><Password>" & UCClient.Common.EncodeHash(UCase("Tel:SVC:" & sSid)) & "</Password>")
      ' One call rings and is given up, the other is answered
      For Each s In {"M1,0611000001,RINGING", "M2,0611000002,RINGING", "M2,0611000002,CONNECTED"}
        Dim v() As String = s.Split(","c)
        h.Send("<Packet Type=""Event""><Event>Update</Event><Entity>Connection</Entity><Id>" & v(0) & "</Id><Values><DeviceId>" & sDev & "</DeviceId><State>" & v(2) & "</State><Caller><Tel>" & v(1) & "</Tel></Caller><Called><Tel>421</Tel></Called></Values></Packet>")
      Next
      Threading.Thread.Sleep(500)
      ' Both removes go in one send, as two packets back to back.
      h.Send("<Packet Type=""Event""><Event>Remove</Event><Entity>Connection</Entity><Id>M1</Id></Packet><Packet Type=""Event""><Event>Remove</Event><Entity>Connection</Entity><Id>M2</Id></Packet>")
      Threading.Thread.Sleep(500)
      ' A contact's call history as the client asks it: the connections whose call had the number at either end
      Dim sGet As String = ""
      ' Each number is paired with its expected Missed flag: 1 for the call that only rang, 0 for
      ' the answered one.
      For Each s In {"0611000001,1", "0611000002,0"}
        Dim v() As String = s.Split(","c)
        ' Condition.Or matches a connection when its call had the number as caller or as called;
        ' the CallHistory. prefix names fields of the related entity.
        sGet = a.Request("<Command>Get</Command><Entity>ConnectionHistory</Entity><Fields><Start/><CallHistoryId/><CallHistory><DurationTotal/><CallerTel/><CalledTel/><Missed/></CallHistory></Fields>" &
                                       "<Filter><Condition.Or><CallHistory.CallerTel>" & v(0) & "</CallHistory.CallerTel><CallHistory.CalledTel>" & v(0) & "</CallHistory.CalledTel></Condition.Or></Filter>")
        Assert.Equal("1", Client.Value(sGet, "Count"))
        ' The related entity's element closes in upper case, CALLHISTORY, as the reply is expected
        ' to write it.
        Assert.Contains("<CallerTel>" & v(0) & "</CallerTel><CalledTel>421</CalledTel><Missed>" & v(1) & "</Missed></CALLHISTORY>", sGet)
      Next
      ' The answered call as the client's call window asks for it: the call with its leg
      Dim sCall As String = a.Request("<Command>GetCall</Command><Entity>Session</Entity><CallId>" & Client.Value(sGet, "CallHistoryId") & "</CallId>")
      Assert.Contains("<CallerTel>0611000002</CallerTel>", sCall)
      Assert.Matches("(?s)<Connections>.*<Id>M2</Id>.*</Connections>", sCall)
      ' The call lists only its own leg; the given-up call's M1 is not among its connections.
      Assert.DoesNotContain("<Id>M1</Id>", sCall)
    End Using
  End Sub
End Class
