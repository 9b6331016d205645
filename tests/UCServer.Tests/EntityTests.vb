Imports Xunit

''' <summary>Get, Set, Create, Delete and Count on a cached entity (Device) and on a stored one (Contact, read by SQL).</summary>
<Collection("Server")>
Public Class EntityTests

  ''' <summary>
  ''' The fixture is taken but not kept; the Server collection makes these tests share one server
  ''' with the other classes of that collection, and they never run in parallel with each other.
  ''' </summary>
  Public Sub New(f As ServerFixture)
  End Sub

  <Fact> Public Sub CachedEntitiesTakeFilterFieldsSortAndMaxRows()
    Using a As New Client
      a.Login("system", "SYSTEM_PASSWORD_PLACEHOLDER")
      ' Client.Value takes the new Id out of the reply, to tie the devices to this equipment.
      Dim sEq As String = Client.Value(a.Request("<Command>Create</Command><Entity>Equipment</Entity><Values><Name>E1</Name><ClassType>EP</ClassType></Values>"), "Id")
      For Each sExt As String In {"301", "302", "303"}
        a.Request("<Command>Create</Command><Entity>Device</Entity><Values><ShortName>" & sExt & "</ShortName><ClassType>DE</ClassType><EquipmentId>" & sEq & "</EquipmentId></Values>")
      Next
      ' Three devices match the filter; sorted by ShortName descending and cut to two rows, 303
      ' and 302 come back and 301 does not.
      Dim sGet As String = a.Request("<Command>Get</Command><Entity>Device</Entity><Filter><EquipmentId>" & sEq & "</EquipmentId></Filter>" &
                                     "<Fields><ShortName/></Fields><Sort><ShortName Order=""Desc""/></Sort><MaxRows>2</MaxRows>")
      Assert.Equal("2", Client.Value(sGet, "Count"))
      Assert.True(sGet.IndexOf("<ShortName>303<") < sGet.IndexOf("<ShortName>302<"))
      ' Only the fields asked for come back; EquipmentId, used in the filter, is left out.
      Assert.DoesNotContain("<EquipmentId>", sGet)
      ' The fields of a related entity come with it, though its key is not asked for
      Assert.Contains("<Equipment><Id>" & sEq & "</Id><Name>E1</Name>", a.Request("<Command>Get</Command><Entity>Device</Entity><Filter><EquipmentId>" & sEq &
                      "</EquipmentId></Filter><Fields><ShortName/><Equipment><Name/></Equipment></Fields>"))

      ' The Id of 301 is looked up by its ShortName for the Set, Get and Delete that follow.
      Dim s301 As String = Client.Value(a.Request("<Command>Get</Command><Entity>Device</Entity><Filter><ShortName>301</ShortName></Filter>"), "Id")
      Assert.Contains("<Result>SUCCESS</Result>", a.Request("<Command>Set</Command><Entity>Device</Entity><Id>" & s301 & "</Id><Values><Name>Front desk</Name></Values>"))
      Assert.Contains("<Name>Front desk</Name>", a.Request("<Command>Get</Command><Entity>Device</Entity><Id>" & s301 & "</Id>"))
      ' A field name shorter than " desc" sorts too
      sGet = a.Request("<Command>Get</Command><Entity>Device</Entity><Filter><EquipmentId>" & sEq & "</EquipmentId></Filter><Sort><Name/></Sort>")
      Assert.True(sGet.IndexOf("<ShortName>302<") < sGet.IndexOf("<ShortName>301<"))
      ' Deleting 301 leaves 302 and 303 on the equipment, as the count below checks.
      Assert.Contains("<RowsAffected>1</RowsAffected>", a.Request("<Command>Delete</Command><Entity>Device</Entity><Id>" & s301 & "</Id>"))
      Assert.Equal("2", Client.Value(a.Request("<Command>Count</Command><Entity>Device</Entity><Filter><EquipmentId>" & sEq & "</EquipmentId></Filter>"), "Count"))
    End Using
  End Sub

  <Fact> Public Sub AMonitorOfSomeEventsTakesChangesOfThoseFieldsOnly()
    Using a As New Client
      a.Login("system", "SYSTEM_PASSWORD_PLACEHOLDER")
      Dim sDev As String = Client.Value(a.Request("<Command>Create</Command><Entity>Device</Entity><Values><ShortName>311</ShortName><ClassType>DE</ClassType></Values>"), "Id")
      ' Events lists ShortName only, so only changes to that field should produce packets for this
      ' monitor.
      a.Request("<Command>Monitor</Command><Entity>Device</Entity><MonitorId>E311</MonitorId><Filter><Id>" & sDev & "</Id></Filter><Events><ShortName/></Events>")
      ' Name is a part of ShortName, not one of the events
      a.Request("<Command>Set</Command><Entity>Device</Entity><Id>" & sDev & "</Id><Values><Name>Lobby</Name></Values>")
      a.Request("<Command>Set</Command><Entity>Device</Entity><Id>" & sDev & "</Id><Values><ShortName>312</ShortName></Values>")
      ' The first packet seen for E311 must report the ShortName change, so the Set of Name before
      ' it produced none.
      Assert.Contains("<Changes>ShortName</Changes>", a.Receive("<MonitorId>E311</MonitorId>"))
    End Using
  End Sub

  <Fact> Public Sub StoredEntitiesAreReadAndWrittenBySql()
    Using a As New Client
      a.Login("system", "SYSTEM_PASSWORD_PLACEHOLDER")
      ' The name holds an apostrophe, and it must come back unchanged through the SQL write and
      ' read.
      Dim sId As String = Client.Value(a.Request("<Command>Create</Command><Entity>Contact</Entity><Values><Name>O'Brien</Name><Tel>5550100</Tel><Company>Acme</Company></Values>"), "Id")
      Dim sGet As String = a.Request("<Command>Get</Command><Entity>Contact</Entity><Filter><Tel>5550100</Tel></Filter>")
      Assert.Contains("<Name>O'Brien</Name>", sGet)
      Assert.Contains("<Company>Acme</Company>", sGet)
      ' The client's company search lists them by display name
      Assert.Contains("<Result>SUCCESS</Result>", a.Request("<Command>Get</Command><Entity>Company</Entity><Sort><DisplayName/></Sort>"))
      ' A Create that names no entity (the admin program's licence page) gives no Id for the wizard to take as its site
      Assert.DoesNotContain("<Id>", a.Request("<Command>Create</Command><Values><Name>Licence</Name></Values>"))
      a.Request("<Command>Set</Command><Entity>Contact</Entity><Id>" & sId & "</Id><Values><Name>Brien</Name></Values>")
      Assert.Contains("<Name>Brien</Name>", a.Request("<Command>Get</Command><Entity>Contact</Entity><Id>" & sId & "</Id>"))
      ' The Set changed the name but not the number, so exactly one contact still matches.
      Assert.Equal("1", Client.Value(a.Request("<Command>Count</Command><Entity>Contact</Entity><Filter><Tel>5550100</Tel></Filter>"), "Count"))
      a.Request("<Command>Delete</Command><Entity>Contact</Entity><Id>" & sId & "</Id>")
      Assert.Equal("0", Client.Value(a.Request("<Command>Count</Command><Entity>Contact</Entity><Filter><Tel>5550100</Tel></Filter>"), "Count"))
    End Using
  End Sub

  <Fact> Public Sub ACountOfATenantsSessionTakesItsTenantOnly()
    Using a As New Client, h As New Client
      a.Login("system", "SYSTEM_PASSWORD_PLACEHOLDER")
      ' Two contacts share one number: Ann belongs to tenant T6, Bob to no tenant.
      Dim sTenant As String = Client.Value(a.Request("<Command>Create</Command><Entity>Tenant</Entity><Values><ShortName>T6</ShortName><Name>T6</Name></Values>"), "Id")
      a.Request("<Command>Create</Command><Entity>Contact</Entity><Values><Name>Ann</Name><Tel>5550600</Tel><TenantId>" & sTenant & "</TenantId></Values>")
      a.Request("<Command>Create</Command><Entity>Contact</Entity><Values><Name>Bob</Name><Tel>5550600</Tel></Values>")
      Dim sSid As String = Client.Value(h.Request("<Command>GetId</Command><Entity>Session</Entity>"), "SessionId")
      ' The service password is the hash of "TESTS:SVC:" plus the session id, upper-cased; naming
      ' T6 ties this session to that tenant.
      h.Request("<Command>LoginService</Command><Application>Tests</Application><Tenant>T6</Tenant><Password>" & UCClient.Common.EncodeHash(UCase("Tests:SVC:" & sSid)) & "</Password>")
      ' Only Ann is counted, so a tenant's session does not see rows without its tenant.
      Assert.Equal("1", Client.Value(h.Request("<Command>Count</Command><Entity>Contact</Entity><Filter><Tel>5550600</Tel></Filter>"), "Count"))
    End Using
  End Sub
End Class
