Imports System.Collections.Concurrent

''' <summary>
''' A driver as 038's EquipmentHost holds it: initialized with an Equipment config, its
''' EquipmentEvent packets collected in order, and a stand-in switch on a loopback address.
''' </summary>
Friend Class Driver
    Implements IDisposable
    Public ReadOnly Eq As Interfaces.IEquipment
    Public ReadOnly Pbx As CstaPbx.Pbx
    Public ReadOnly Snmp As CstaPbx.SnmpAgent
    Private ReadOnly m_Events As New BlockingCollection(Of dbPacket)
    ''' <summary>Events received and not yet taken by WaitFor.</summary>
    Public ReadOnly Seen As New List(Of dbPacket)
    Public ReadOnly Port As Integer

    Public Sub New(ByVal eq As Interfaces.IEquipment, ByVal sDialect As String, ByVal iPort As Integer, ByVal sConfig As String)
        Me.Eq = eq
        Port = iPort
        Pbx = New CstaPbx.Pbx(sDialect, "201:Alan Carter,202:Beth Morgan,203:Colin Hayes")
        Pbx.Start(Ip, iPort)
        Snmp = New CstaPbx.SnmpAgent(Pbx.Switch, "public")
        Snmp.Start(Ip, 161)
        AddHandler eq.EquipmentEvent, Sub(p) m_Events.Add(p)
        eq.Initialize(New dbPacket("Equipment", "Ip=" & Ip & "," & sConfig))
    End Sub

    ''' <summary>A loopback address of the tests' own, so that the SNMP agent can take port 161 (one test at a
    ''' time: the test classes share the collection "Switch").</summary>
    Public Const Ip As String = "127.0.0.13"

    ''' <summary>The first event not yet taken that matches, waiting up to 10 seconds, else Nothing.</summary>
    Public Function WaitFor(ByVal sEntity As String, ByVal sEvent As String, ByVal f As Func(Of dbPacket, Boolean)) As dbPacket
        Dim m As Func(Of dbPacket, Boolean) = Function(x) UCase(x.Value("Entity")) = sEntity AndAlso UCase(x.Value("Event")) = UCase(sEvent) AndAlso f(x)
        Dim p As dbPacket = Seen.FirstOrDefault(m), t As Date = Now.AddSeconds(10)
        Do While p Is Nothing AndAlso m_Events.TryTake(p, CInt(Math.Max(0, (t - Now).TotalMilliseconds)))
            Seen.Add(p)
            If Not m(p) Then p = Nothing
        Loop
        Seen.Remove(p)
        Return p
    End Function

    Public Function State(ByVal sState As String) As dbPacket
        Return WaitFor("EQUIPMENT", "Update", Function(p) p.Value("Values\State") = sState)
    End Function

    Public Function Device(ByVal sDevice As String, ByVal sField As String, ByVal sValue As String) As dbPacket
        Return WaitFor("DEVICE", "Update", Function(p) p.Value("Device") = sDevice AndAlso p.Value(sField) = sValue)
    End Function

    ''' <summary>The device's report that its monitor started: ONLINE, or ONHOOK at once (024's Intelbras).</summary>
    Public Function Monitored(ByVal sDevice As String) As dbPacket
        Return WaitFor("DEVICE", "Update", Function(p) p.Value("Device") = sDevice AndAlso (p.Value("State") = "ONLINE" OrElse p.Value("State") = "ONHOOK"))
    End Function

    ''' <summary>The next CONNECTION event of the device in that state ("CLEARED" for a Remove); its Connection.</summary>
    Public Function Leg(ByVal sDevice As String, ByVal sState As String) As String
        Dim p As dbPacket = WaitFor("CONNECTION", If(sState = "CLEARED", "Remove", "Update"), Function(x) x.Value("Device") = sDevice AndAlso (sState = "CLEARED" OrElse x.Value("State") = sState))
        Return If(p Is Nothing, Nothing, CStr(p.Value("Connection")))
    End Function

    ''' <summary>The events seen so far, for a failing assertion's message.</summary>
    Public Function Dump() As String
        Return String.Join(vbLf, Seen.Select(Function(p) p.OuterXml))
    End Function

    Public Function Command(ByVal sValues As String) As dbResult
        Return Eq.ConnectionCommand(New dbPacket("Packet", sValues))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Eq.Disconnect()
        Pbx.Stop()
        Snmp.Stop()
    End Sub
End Class
