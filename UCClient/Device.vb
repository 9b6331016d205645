''' <summary>
''' The client's own telephony device on the server: the DEVICE named by the Devices config (MainDevice\Device,
''' or the logged-in user's device). Commands go to the server as DEVICE and CONNECTION commands; the device's
''' connections are monitored and reported through DeviceEvent (Event CONNECTIONUPDATE / CONNECTIONREMOVE with the
''' connection's fields, STATEUPDATE with the device's, READY once loaded).
''' </summary>
Public Class Device
  Implements Interfaces.IDeviceTelephony, Interfaces.IDevicePeers

  Public Event PeerEvent(Packet As dbPacket)
  Public Event PendingEvent(pendingData As dbResult) Implements Interfaces.IDevice.PendingEvent
  Public Event DeviceEvent(deviceData As dbPacket) Implements Interfaces.IDevice.DeviceEvent

  ''' <summary>
  ''' Holds the instance handed out by GetInstance; New Device can still create separate instances,
  ''' since the class declares no constructor.
  ''' </summary>
  Private Shared m_Instance As Device
  ''' <summary>
  ''' Most server calls return FAILURE NOTAVAILABLE while this is Nothing; GetPeers returns an empty
  ''' list instead. SetProperty("Session", ...) sets it.
  ''' </summary>
  Friend Session As Session
  Private m_Config As dbPacket
  ''' <summary>
  ''' The latest device packet: the entity from Load, then the packet of each device update;
  ''' GetProperty answers from it.
  ''' </summary>
  Private m_Entity As dbPacket
  ''' <summary>
  ''' Case-insensitive, so a value set as "Location" is found again as "LOCATION".
  ''' </summary>
  Private ReadOnly m_Properties As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
  ''' <summary>
  ''' Assigning these WithEvents fields in Load hooks up the Handles methods below; setting them to
  ''' Nothing in Unload unhooks them.
  ''' </summary>
  Private WithEvents m_Connections As Entities
  Private WithEvents m_DeviceEntity As Entity
  Public Property Id As String = "" Implements Interfaces.IComponent.Id
  Public Property Disabled As Boolean Implements Interfaces.IComponent.Disabled
  Public Property State As String = "" Implements Interfaces.IDevice.State

  Public Shared Function GetInstance() As Device
    If m_Instance Is Nothing Then m_Instance = New Device
    Return m_Instance
  End Function

#Region "Connections"
  Public ReadOnly Property ActiveConnectionId As String
    Get
      ' The first connection, in collection order, whose State is CONNECTED in any letter case, or
      ' "" when none is.
      Return GetConnectionId("CONNECTED")
    End Get
  End Property

  Public ReadOnly Property ConnectionsCount As Integer
    Get
      ' 0 before Load and after Unload.
      If m_Connections Is Nothing Then Return 0
      Return m_Connections.Count
    End Get
  End Property

  ''' <summary>The position (from 0) of a connection, or -1.</summary>
  Public Function ConnectionIndex(sConnectionId As String) As Integer
    For i As Integer = 0 To ConnectionsCount - 1
      ' Linear scan with a case-insensitive Id match; with Ids "a" and "B", asking for "b" returns
      ' 1.
      If String.Equals(m_Connections(i).Id, sConnectionId, StringComparison.OrdinalIgnoreCase) Then Return i
    Next
    Return -1
  End Function

  ''' <summary>A connection by its Id or its position (from 0).</summary>
  Public Function GetConnection(o As Object) As Connection
    If m_Connections Is Nothing Then Return Nothing
    Dim p As dbPacket
    ' Only a boxed Integer counts as a position; any other type, even a Long 0, is converted with
    ' CStr and looked up as the Id "0".
    If TypeOf o Is Integer Then
      If CInt(o) < 0 OrElse CInt(o) >= ConnectionsCount Then Return Nothing
      p = m_Connections(CInt(o))
    Else
      p = m_Connections(CStr(o))
    End If
    If p Is Nothing Then Return Nothing
    ' A new Connection wrapper is built on every call.
    Return New Connection(p)
  End Function

  Public Function GetConnectionValue(sConnId As String, sName As String) As String
    Dim c As dbPacket = If(m_Connections Is Nothing, Nothing, m_Connections(sConnId))
    ' An unknown connection, or none loaded, yields "" rather than Nothing.
    If c Is Nothing Then Return ""
    Return CStr(c.Value(sName, ""))
  End Function

  Public Sub SetConnectionValue(sConnId As String, sName As String, sValue As String)
    Dim c As dbPacket = If(m_Connections Is Nothing, Nothing, m_Connections(sConnId))
    ' An unknown connection Id is ignored without error.
    If c IsNot Nothing Then c.Value(sName) = sValue
  End Sub

  ''' <summary>Looks a number or name up among the server's contacts (Search ADDRESSBOOK).</summary>
  Public Function SearchCache(oFilter As Object, sType As String, oOptions As Object) As dbResult
    ' An empty type becomes CONTACT; a filter that is not a dbPacket becomes Nothing through
    ' TryCast.
    Return Search(If(Len(sType) > 0, sType, "CONTACT"), TryCast(oFilter, dbPacket))
  End Function

  Private Sub m_Connections_Added(sEntityId As String, _Entity As Entity) Handles m_Connections.Added
    ' Added and updated connections both report CONNECTIONUPDATE, so listeners handle new and
    ' changed connections the same way.
    RaiseConnection("CONNECTIONUPDATE", _Entity)
  End Sub

  Private Sub m_Connections_Updated(sEntityId As String, _Entity As Entity, sChanges As String) Handles m_Connections.Updated
    RaiseConnection("CONNECTIONUPDATE", _Entity)
  End Sub

  Private Sub m_Connections_Removed(sEntityId As String) Handles m_Connections.Removed
    ' Only the Id is known after removal, so a minimal packet with State COMPLETED stands for the
    ' connection.
    Dim p As New dbPacket("Connection")
    p.Id = sEntityId
    p.Value("State") = "COMPLETED"
    RaiseConnection("CONNECTIONREMOVE", p)
  End Sub

  Private Sub RaiseConnection(sEvent As String, p As dbPacket)
    ' Every connection event is a packet named Connection whose Event field says which kind it is.
    Dim x As dbPacket = p.Clone("Connection")
    x.Value("Event") = sEvent
    RaiseEvent DeviceEvent(x)
  End Sub

  Private Sub m_DeviceEntity_Updated(sEntityId As String, Packet As dbPacket, sChanges As String) Handles m_DeviceEntity.Updated
    ' Replacing m_Entity means later GetProperty calls read the updated fields.
    m_Entity = Packet
    ' A packet without State keeps the previous State, since the current value is the default.
    State = CStr(Packet.Value("State", State))
    Dim x As dbPacket = Packet.Clone("Device")
    x.Value("Event") = "STATEUPDATE"
    x.Value("Changes") = sChanges
    RaiseEvent DeviceEvent(x)
  End Sub
#End Region

#Region "IComponent / IDevice"
  ''' <summary>Takes the Devices config: MainDevice\Device names the DEVICE (its ShortName).</summary>
  Public Function Initialize(Config As dbPacket) As dbResult Implements Interfaces.IComponent.Initialize
    ' Only stores the config; nothing reaches the server until Load.
    m_Config = Config
    Return New dbResult("SUCCESS")
  End Function

  Public Function Configure(Config As dbPacket) As dbResult Implements Interfaces.IComponent.Configure
    Return Initialize(Config)
  End Function

  ''' <summary>Finds the device on the server, monitors it and its connections, and reports READY.</summary>
  Public Function Load() As dbResult Implements Interfaces.IComponent.Load
    ' Load needs a connected Session; Initialize must run before it for MainDevice\Device to be
    ' used, otherwise the user's DeviceId decides.
    If Session Is Nothing OrElse Not Session.Connected Then Return New dbResult("FAILURE", "NOTAVAILABLE")
    Dim sName As String = ""
    If m_Config IsNot Nothing Then sName = CStr(m_Config.Value("MainDevice\Device", ""))
    Dim xFilter As dbFilter
    ' The configured name wins: with MainDevice\Device set to 201, the device is searched by
    ' ShortName 201 even if the user has a DeviceId.
    If Len(sName) > 0 Then
      xFilter = New dbFilter("ShortName", sName)
    ElseIf Session.User IsNot Nothing AndAlso Len(Session.User.Value("DeviceId", "")) > 0 Then
      xFilter = New dbFilter("Id", Session.User.Value("DeviceId"))
    Else
      Return New dbResult("FAILURE", "NODESTINATION")
    End If
    ' All fields are requested, so GetProperty can read any device field from it.
    m_DeviceEntity = Session.dbGetEntity("DEVICE", xFilter, New dbFields("All"), True)
    If m_DeviceEntity Is Nothing Then Return New dbResult("FAILURE", "NOENTITY")
    m_Entity = m_DeviceEntity
    ' Id and State come from the found entity; Id then selects the connections below.
    Id = m_DeviceEntity.Id
    State = CStr(m_DeviceEntity.Value("State", ""))
    ' Connections are filtered by this device's Id and fetched with their own fields and those of
    ' their call.
    m_Connections = Session.dbGetEntities("CONNECTION", New dbFilter("DeviceId", Id), New dbFields("All,Call\All"), True)
    Dim x As New dbPacket("Device")
    x.Value("Event") = "READY"
    ' READY is raised only after the device and connection fields are set, so a listener can
    ' already query ConnectionsCount and GetConnection.
    RaiseEvent DeviceEvent(x)
    Return New dbResult("SUCCESS")
  End Function

  Public Function Unload() As dbResult Implements Interfaces.IComponent.Unload
    ' After Unload, Id, State and m_Entity keep their last values, so GetProperty still answers
    ' from the last device packet.
    If m_Connections IsNot Nothing Then m_Connections.Dispose()
    m_Connections = Nothing
    m_DeviceEntity = Nothing
    Return New dbResult("SUCCESS")
  End Function

  ''' <summary>What SetProperty kept; "Capabilities" and "Location" come from the device; else a device field.</summary>
  Public Function GetProperty(sProperty As String) As Object Implements Interfaces.IComponent.GetProperty
    ' Stored values come first: after SetProperty("Capabilities", x), GetProperty("capabilities")
    ' returns x, not the device's.
    If m_Properties.ContainsKey(sProperty) Then Return m_Properties(sProperty)
    Select Case UCase(sProperty)
      Case "CAPABILITIES"
        ' Before Load, a new packet named Capabilities or Location is returned instead of Nothing.
        Return If(m_Entity Is Nothing, New dbPacket("Capabilities"), m_Entity.SubPacket("Capabilities", True))
      Case "LOCATION"
        Return If(m_Entity Is Nothing, New dbPacket("Location"), m_Entity.SubPacket("Location", True))
      Case "PEERTYPES"
        ' A fixed list whose ShortNames USER and DEVICE are the PeerType values GetPeers accepts.
        Dim xTypes As New dbPacket("PeerTypes")
        For Each sType As String In New String() {"User", "Device"}
          xTypes.Value(sType & "\Name") = sType
          xTypes.Value(sType & "\ShortName") = UCase(sType)
        Next
        Return xTypes
    End Select
    ' Any other name reads a device field, or "" before Load.
    If m_Entity Is Nothing Then Return ""
    Return m_Entity.Value(sProperty, "")
  End Function

  ''' <summary>Keeps a property; Availability and AbsenceText are set on the user on the server.</summary>
  Public Sub SetProperty(sProperty As String, sValue As Object) Implements Interfaces.IComponent.SetProperty
    ' Every property is stored first, including Session, so GetProperty returns it too.
    m_Properties(sProperty) = sValue
    Select Case UCase(sProperty)
      Case "SESSION"
        ' A value that is not a Session is still stored above but leaves the field unchanged.
        If TypeOf sValue Is Session Then Session = CType(sValue, Session)
      Case "AVAILABILITY", "ABSENCETEXT"
        ' With no Session or no user, the value is only kept locally.
        If Session IsNot Nothing AndAlso Session.User IsNot Nothing Then
          Dim v As New dbValues
          v.Value(If(UCase(sProperty) = "AVAILABILITY", "Availability", "AbsenceText"), True) = CStr(sValue)
          Session.dbSet("USER", New dbFilter("Id", Session.User.Id), v)
        End If
    End Select
  End Sub

  Public Function GetPicture(sPicture As String) As System.Drawing.Image Implements Interfaces.IComponent.GetPicture
    Return Nothing
  End Function

  Public Function GetPicture(sPicture As String, sState As String) As System.Drawing.Image Implements Interfaces.IComponent.GetPicture
    Return Nothing
  End Function

  ''' <summary>A destination needs a digit or an address.</summary>
  Public Function ValidateDestination(sDestination As String, bStyleOnly As Boolean) As Interfaces.ValidationResult Implements Interfaces.IDevice.ValidateDestination
    ' Valid when DigitsOnly leaves anything or the text contains "@"; bStyleOnly does not affect
    ' the outcome.
    If Len(DigitsOnly(sDestination)) > 0 OrElse InStr(sDestination, "@") > 0 Then Return Interfaces.ValidationResult.Valid
    Return Interfaces.ValidationResult.Invalid
  End Function

  ''' <summary>The call actions for a connection in its state.</summary>
  Public Function GetActions(oEntity As dbPacket, sEntityType As String) As dbPacket Implements Interfaces.IDevice.GetActions
    Dim p As New dbPacket("Actions")
    If oEntity Is Nothing Then Return p
    Dim s As String
    ' States match in any letter case; a packet with no State, or one not listed, offers only
    ' MakeCall. Example: "held" gives Unhold and Hangup.
    Select Case UCase(oEntity.Value("State", ""))
      Case "RINGING", "DIALBACK" : s = "Answer,Deflect,Hangup"
      Case "CONNECTED", "CONFERENCED" : s = "Hold,Hangup,Transfer,Consult,Conference,SendDTMF"
      Case "HELD", "HELDXFER" : s = "Unhold,Hangup"
      Case "DIALING", "RINGBACK", "BUSY" : s = "Hangup"
      Case Else : s = "MakeCall"
    End Select
    For Each a In s.Split(","c)
      ' Each action is stored with its own name as the value.
      p.Value(a) = a
    Next
    Return p
  End Function

  ''' <summary>
  ''' The users and devices on the server as peers: PeerType USER or DEVICE (both when empty), the rest of the
  ''' filter matched here (Operator Like: holds the text; Condition.Or: one of its fields). Each carries its type
  ''' as Type (value and attribute).
  ''' </summary>
  Public Function GetPeers(Filter As dbPacket) As dbPacket Implements Interfaces.IDevicePeers.GetPeers
    Dim xPeers As New dbPacket("Peers")
    If Session Is Nothing Then Return xPeers
    Dim xFilter As dbPacket = If(Filter Is Nothing, New dbPacket("Filter"), Filter.Clone("Filter"))
    ' PeerType "device" limits the search to DEVICE; an empty value keeps both; any other value,
    ' such as "GROUP", skips both and returns an empty list.
    Dim sType As String = UCase(xFilter.Value("PeerType", ""))
    ' PeerType and All are removed so that only field conditions remain for Fits.
    xFilter.Remove("PeerType")
    xFilter.Remove("All")
    For Each sEntity As String In New String() {"USER", "DEVICE"}
      If Len(sType) > 0 AndAlso sType <> sEntity Then Continue For
      ' Every entity of the type is fetched with the All filter and matched here rather than on
      ' the server.
      For Each e As dbPacket In Session.dbGet(sEntity, New dbFilter("All")).Entities
        If Not Fits(e, xFilter) Then Continue For
        Dim p As dbPacket = e.Clone("Peer")
        p.Attribute("Type") = sEntity
        p.Value("Type") = sEntity
        ' A device is reached at its own number.
        If sEntity = "DEVICE" AndAlso Len(p.Value("CurrentTel", "")) = 0 Then p.Value("CurrentTel") = p.Value("ShortName", "")
        xPeers.Append(p)
      Next
    Next
    Return xPeers
  End Function

  Private Shared Function Fits(p As dbPacket, xFilter As dbPacket) As Boolean
    ' Top-level conditions must all match; inside Condition.Or one child is enough. An empty
    ' filter accepts every entity, while a Condition.Or with no children rejects all.
    For Each f As dbPacket In xFilter.SubPackets
      Dim bFit As Boolean = False
      If UCase(f.Name) = "CONDITION.OR" Then
        For Each g As dbPacket In f.SubPackets
          If FitsField(p, g) Then bFit = True
        Next
      Else
        bFit = FitsField(p, f)
      End If
      If Not bFit Then Return False
    Next
    Return True
  End Function

  Private Shared Function FitsField(p As dbPacket, f As dbPacket) As Boolean
    Dim s As String = CStr(p.Value(f.Name, ""))
    ' Like is a case-insensitive substring test in which empty text matches anything; otherwise
    ' the whole value must equal the text, ignoring case. A missing field reads as "", so it
    ' passes only an empty condition.
    If UCase(f.Attribute("Operator", "")) = "LIKE" Then Return InStr(s, f.InnerText, CompareMethod.Text) > 0 OrElse Len(f.InnerText) = 0
    Return String.Equals(s, f.InnerText, StringComparison.OrdinalIgnoreCase)
  End Function

  Public Function Search(sType As String, Filter As dbPacket) As dbResult Implements Interfaces.IDevice.Search
    If Session Is Nothing Then Return New dbResult("FAILURE", "NOTAVAILABLE")
    Return Session.dbGet(sType, Filter)
  End Function

  Public Function Save(sType As String, sEntityId As String, xValues As dbPacket) As dbResult Implements Interfaces.IDevice.Save
    If Session Is Nothing Then Return New dbResult("FAILURE", "NOTAVAILABLE")
    ' An empty Id creates a new entity; any other Id updates the entity with that Id.
    If Len(sEntityId) = 0 Then Return Session.dbCreate(sType, xValues)
    Return Session.dbSet(sType, New dbFilter("Id", sEntityId), xValues)
  End Function

  Public Function Delete(sType As String, sEntityId As String) As dbResult Implements Interfaces.IDevice.Delete
    If Session Is Nothing Then Return New dbResult("FAILURE", "NOTAVAILABLE")
    Return Session.dbDelete(sType, New dbFilter("Id", sEntityId))
  End Function
#End Region

#Region "IDeviceTelephony"
  Private Function DeviceCommand(sCommand As String, sValues As String) As dbResult
    If Session Is Nothing Then Return New dbResult("FAILURE", "NOTAVAILABLE")
    Dim v As New dbValues
    ' The device Id is set first and sValues is appended after it; callers build sValues as
    ' comma-separated Name=Value pairs.
    v.Value("Id") = Id
    v.AppendValues(sValues)
    Return Session.dbCommand("DEVICE", sCommand, v)
  End Function

  Private Function ConnectionCommand(sCommand As String, sConnectionId As String, Optional sName As String = "", Optional sValue As String = "") As dbResult
    If Session Is Nothing Then Return New dbResult("FAILURE", "NOTAVAILABLE")
    Dim v As New dbValues
    v.Value("Id") = sConnectionId
    ' At most one extra named value is sent besides the connection Id.
    If Len(sName) > 0 Then v.Value(sName) = sValue
    Return Session.dbCommand("CONNECTION", sCommand, v)
  End Function

  Public Function GetHeldConnectionId(sConsultId As String) As String Implements Interfaces.IDeviceTelephony.GetHeldConnectionId
    For i As Integer = 0 To ConnectionsCount - 1
      Dim c As dbPacket = m_Connections(i)
      ' The first connection other than the consult one whose State starts with HELD in any case,
      ' so both HELD and HELDXFER qualify.
      If c.Id <> sConsultId AndAlso InStr(UCase(c.Value("State", "")), "HELD") = 1 Then Return c.Id
    Next
    Return ""
  End Function

  Public Function GetConnectionId(sState As String) As String Implements Interfaces.IDeviceTelephony.GetConnectionId
    For i As Integer = 0 To ConnectionsCount - 1
      Dim c As dbPacket = m_Connections(i)
      ' An empty sState returns the first connection whatever its state.
      If Len(sState) = 0 OrElse String.Equals(c.Value("State", ""), sState, StringComparison.OrdinalIgnoreCase) Then Return c.Id
    Next
    Return ""
  End Function

  Public Function GetCalls(Filter As dbPacket, iMaxRows As Integer, iPageNo As Integer) As dbResult Implements Interfaces.IDeviceTelephony.GetCalls
    If Session Is Nothing Then Return New dbResult("FAILURE", "NOTAVAILABLE")
    ' With iMaxRows 50 and iPageNo 2 the options read "MaxRows=50,PageNo=2"; results are sorted on
    ' Start.
    Return Session.dbGet("CONNECTIONHISTORY", Filter, Nothing, New dbSorts("Start", True), New dbOptions("MaxRows=" & iMaxRows & ",PageNo=" & iPageNo))
  End Function

  Public Function MakeCall(Number As String, Optional sCustom As String = "") As dbResult Implements Interfaces.IDeviceTelephony.MakeCall
    Dim v As New dbValues
    v.Value("Id") = Id
    v.Value("Destination") = Number
    ' Custom is sent only when non-empty.
    If Len(sCustom) > 0 Then v.Value("Custom") = sCustom
    If Session Is Nothing Then Return New dbResult("FAILURE", "NOTAVAILABLE")
    Return Session.dbCommand("DEVICE", "MakeCall", v)
  End Function

  Public Function Feature(Code As String, sState As String) As dbResult Implements Interfaces.IDeviceTelephony.Feature
    ' Code and sState are joined into one pairs string, e.g. Code 12 and state On give
    ' "Feature=12,State=On".
    Return DeviceCommand("Feature", "Feature=" & Code & ",State=" & sState)
  End Function

  Public Function Pickup(Number As String) As dbResult Implements Interfaces.IDeviceTelephony.Pickup
    Return DeviceCommand("Pickup", "Destination=" & Number)
  End Function

  Public Function Answer(ConnectionId As String) As dbResult Implements Interfaces.IDeviceTelephony.Answer
    ' Answer, Hangup, Hold, Unhold, RecordStop, RecordSuspend and RecordResume send only the
    ' connection Id; the rest of these commands add one value named Destination, ConsultId, Dtmf
    ' or Filename.
    Return ConnectionCommand("Answer", ConnectionId)
  End Function

  Public Function Hangup(ConnectionId As String) As dbResult Implements Interfaces.IDeviceTelephony.Hangup
    Return ConnectionCommand("Hangup", ConnectionId)
  End Function

  Public Function Hold(ConnectionId As String) As dbResult Implements Interfaces.IDeviceTelephony.Hold
    Return ConnectionCommand("Hold", ConnectionId)
  End Function

  Public Function Unhold(ConnectionId As String) As dbResult Implements Interfaces.IDeviceTelephony.Unhold
    Return ConnectionCommand("Unhold", ConnectionId)
  End Function

  Public Function TransferBlind(ConnectionId As String, Number As String) As dbResult Implements Interfaces.IDeviceTelephony.TransferBlind
    Return ConnectionCommand("TransferBlind", ConnectionId, "Destination", Number)
  End Function

  Public Function TransferVM(ConnectionId As String, Number As String) As dbResult Implements Interfaces.IDeviceTelephony.TransferVM
    Return ConnectionCommand("TransferVM", ConnectionId, "Destination", Number)
  End Function

  Public Function Deflect(ConnectionId As String, Number As String) As dbResult Implements Interfaces.IDeviceTelephony.Deflect
    Return ConnectionCommand("Deflect", ConnectionId, "Destination", Number)
  End Function

  Public Function SetupTransfer(ConnectionId As String, Number As String) As dbResult Implements Interfaces.IDeviceTelephony.SetupTransfer
    Return ConnectionCommand("SetupTransfer", ConnectionId, "Destination", Number)
  End Function

  Public Function SetupConference(ConnectionId As String, Number As String) As dbResult Implements Interfaces.IDeviceTelephony.SetupConference
    Return ConnectionCommand("SetupConference", ConnectionId, "Destination", Number)
  End Function

  Public Function TransferCancel(ConnectionId As String, ConsultId As String) As dbResult Implements Interfaces.IDeviceTelephony.TransferCancel
    Return ConnectionCommand("TransferCancel", ConnectionId, "ConsultId", ConsultId)
  End Function

  Public Function TransferComplete(ConnectionId As String, ConsultId As String) As dbResult Implements Interfaces.IDeviceTelephony.TransferComplete
    Return ConnectionCommand("TransferComplete", ConnectionId, "ConsultId", ConsultId)
  End Function

  Public Function ConferenceComplete(ConnectionId As String, ConsultId As String) As dbResult Implements Interfaces.IDeviceTelephony.ConferenceComplete
    Return ConnectionCommand("ConferenceComplete", ConnectionId, "ConsultId", ConsultId)
  End Function

  Public Function SendDTMF(ConnectionId As String, DTMF As String) As dbResult Implements Interfaces.IDeviceTelephony.SendDTMF
    Return ConnectionCommand("SendDtmf", ConnectionId, "Dtmf", DTMF)
  End Function

  Public Function RecordStart(ConnectionId As String, Filename As String) As dbResult Implements Interfaces.IDeviceTelephony.RecordStart
    Return ConnectionCommand("RecordStart", ConnectionId, "Filename", Filename)
  End Function

  Public Function RecordStop(ConnectionId As String) As dbResult Implements Interfaces.IDeviceTelephony.RecordStop
    Return ConnectionCommand("RecordStop", ConnectionId)
  End Function

  Public Function RecordSuspend(ConnectionId As String) As dbResult Implements Interfaces.IDeviceTelephony.RecordSuspend
    Return ConnectionCommand("RecordSuspend", ConnectionId)
  End Function

  Public Function RecordResume(ConnectionId As String) As dbResult Implements Interfaces.IDeviceTelephony.RecordResume
    Return ConnectionCommand("RecordResume", ConnectionId)
  End Function

  Public Function AgentLogin(sAgent As String, sGroup As String, sPassword As String) As dbResult Implements Interfaces.IDeviceTelephony.AgentLogin
    ' Agent 7, group 3 and password p give "Agent=7,Group=3,Password=p"; DeviceCommand sets the
    ' device Id first.
    Return DeviceCommand("AgentLogin", "Agent=" & sAgent & ",Group=" & sGroup & ",Password=" & sPassword)
  End Function

  Public Function AgentChangeState(sAgent As String, sState As String) As dbResult Implements Interfaces.IDeviceTelephony.AgentChangeState
    Return DeviceCommand("AgentChangeState", "Agent=" & sAgent & ",State=" & sState)
  End Function

  Public Function AgentLogout(sAgent As String, sGroup As String) As dbResult Implements Interfaces.IDeviceTelephony.AgentLogout
    ' Logout sends the same Agent and Group pairs as AgentLogin, without a password.
    Return DeviceCommand("AgentLogout", "Agent=" & sAgent & ",Group=" & sGroup)
  End Function
#End Region
End Class
