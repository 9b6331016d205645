' Stand-in PBX (stubs/CstaPbx): a CSTA switch on 127.0.0.1 for the CSTA drivers (009, 018, 024, 040),
' which can't reach a real PBX here. This file: the switch itself, its devices and calls, and the
' events that each change of a call sends to the links that monitor a device in it.

''' <summary>A device's part in a call: Initiated, Connected, Alerting, Held or Queued.</summary>
Public Class Party
    Public Device As String
    Public State As String
End Class

Public Class PbxCall
    Public Id As Integer
    Public Caller As String
    Public Called As String
    Public Parties As New List(Of Party)

    Public Function Party(ByVal sDevice As String) As Party
        Return Parties.FirstOrDefault(Function(p) p.Device = sDevice)
    End Function
End Class

''' <summary>
''' What happened, in the switch's terms; each link encodes it in its own dialect for every
''' monitor of a device in Devices. For Transferred, CallId is the held call, OtherCallId the
''' consultation call, Subject the transferring device, Target the device it went to and Far the
''' device that stays; the call that remains keeps CallId. For Conferenced, CallId is the held call
''' (the conference), OtherCallId the consultation call, Subject the conferencing device and Target
''' the party it added.
''' </summary>
Public Class CallEvent
    Public Kind As String
    Public CallId As Integer
    Public OtherCallId As Integer
    Public Device As String
    Public Subject As String
    Public Caller As String
    Public Called As String
    Public Target As String
    Public Far As String
    Public Cause As Integer = -1
    Public State As String = ""
    Public Devices As New List(Of String)
End Class

Public Class PbxDevice
    Public ShortName As String
    Public Name As String
    Public Dnd As Boolean
    Public Forward As String = ""
End Class

Public Class Switch
    Public ReadOnly Devices As New List(Of PbxDevice)
    Public ReadOnly Calls As New Dictionary(Of Integer, PbxCall)
    Public ReadOnly Links As New List(Of Link)
    Public ReadOnly Lock As New Object
    Private m_NextCall As Integer = 0
    Private m_NextMonitor As Integer = 0

    ''' <summary>"201:Alan Carter,202:Beth Morgan"</summary>
    Public Sub New(ByVal sDevices As String)
        For Each s As String In sDevices.Split(","c)
            If Len(Trim(s)) = 0 Then Continue For
            Dim a() As String = s.Split(":"c)
            Devices.Add(New PbxDevice With {.ShortName = Trim(a(0)), .Name = If(a.Length > 1, Trim(a(1)), "Ext " & Trim(a(0)))})
        Next
    End Sub

    Public Function Device(ByVal sDevice As String) As PbxDevice
        Return Devices.FirstOrDefault(Function(d) d.ShortName = sDevice)
    End Function

    Public Function NewMonitorId() As Integer
        SyncLock Lock
            m_NextMonitor += 1
            Return m_NextMonitor
        End SyncLock
    End Function

    ''' <summary>The calls the device is in, with its part in each.</summary>
    Public Function PartiesOf(ByVal sDevice As String) As List(Of KeyValuePair(Of PbxCall, Party))
        Dim l As New List(Of KeyValuePair(Of PbxCall, Party))
        For Each c As PbxCall In Calls.Values
            Dim p As Party = c.Party(sDevice)
            If p IsNot Nothing Then l.Add(New KeyValuePair(Of PbxCall, Party)(c, p))
        Next
        Return l
    End Function

    ''' <summary>The state of the device's part in the call, or "" when it has none.</summary>
    Public Function StateIn(ByVal iCall As Integer, ByVal sDevice As String) As String
        Dim c As PbxCall = Nothing
        If Not Calls.TryGetValue(iCall, c) Then Return ""
        Dim p As Party = c.Party(sDevice)
        Return If(p Is Nothing, "", p.State)
    End Function

    Private Sub Report(ByVal c As PbxCall, ByVal sKind As String, ByVal sDevice As String, Optional ByVal iCause As Integer = -1, Optional ByVal sExtra As String = "")
        Dim ev As New CallEvent With {.Kind = sKind, .CallId = c.Id, .Device = sDevice, .Subject = sDevice, .Caller = c.Caller, .Called = c.Called, .Cause = iCause}
        ev.Devices.AddRange(c.Parties.Select(Function(p) p.Device))
        If Len(sExtra) > 0 AndAlso Not ev.Devices.Contains(sExtra) Then ev.Devices.Add(sExtra)
        Send(ev)
    End Sub

    Public Sub Send(ByVal ev As CallEvent)
        For Each l As Link In Links.ToArray()
            l.Deliver(ev)
        Next
    End Sub

    ''' <summary>Returns the new call's id, or 0 when the calling device is unknown.</summary>
    Public Function MakeCall(ByVal sCalling As String, ByVal sCalled As String, Optional ByVal iCause As Integer = -1) As Integer
        SyncLock Lock
            If Device(sCalling) Is Nothing Or Len(sCalled) = 0 Then Return 0
            m_NextCall += 1
            Dim c As New PbxCall With {.Id = m_NextCall, .Caller = sCalling, .Called = sCalled}
            Calls.Add(c.Id, c)
            c.Parties.Add(New Party With {.Device = sCalling, .State = "Initiated"})
            Report(c, "ServiceInitiated", sCalling, iCause)
            c.Parties(0).State = "Connected"
            Report(c, "Originated", sCalling, iCause)
            Deliver(c, sCalled)
            Return c.Id
        End SyncLock
    End Function

    ''' <summary>Rings the called device, or its forward target; a number the switch doesn't know is
    ''' reached over the network.</summary>
    Private Sub Deliver(ByVal c As PbxCall, ByVal sCalled As String)
        Dim d As PbxDevice = Device(sCalled)
        If d IsNot Nothing AndAlso Len(d.Forward) > 0 AndAlso d.Forward <> sCalled Then
            d = If(Device(d.Forward), d)
        End If
        If d Is Nothing Then
            Report(c, "Network", c.Caller)
        Else
            c.Parties.Add(New Party With {.Device = d.ShortName, .State = "Alerting"})
            Report(c, "Delivered", d.ShortName)
        End If
    End Sub

    Private Function Find(ByVal iCall As Integer, ByVal sDevice As String, ByRef c As PbxCall) As Party
        If Not Calls.TryGetValue(iCall, c) Then Return Nothing
        Return c.Party(sDevice)
    End Function

    ''' <summary>Each operation returns "" when done, else the CSTA error it fails with.</summary>
    Public Function Answer(ByVal iCall As Integer, ByVal sDevice As String) As String
        SyncLock Lock
            Dim c As PbxCall = Nothing, p As Party = Find(iCall, sDevice, c)
            If p Is Nothing OrElse p.State <> "Alerting" Then Return "invalidConnection"
            p.State = "Connected"
            Report(c, "Established", sDevice)
            Return ""
        End SyncLock
    End Function

    ''' <summary>The device leaves the call; a call left with one party ends for it too.</summary>
    Public Function Clear(ByVal iCall As Integer, ByVal sDevice As String) As String
        SyncLock Lock
            Dim c As PbxCall = Nothing, p As Party = Find(iCall, sDevice, c)
            If p Is Nothing Then Return "invalidConnection"
            c.Parties.Remove(p)
            Report(c, "Cleared", sDevice, , sDevice)
            If c.Parties.Count = 1 Then
                Dim sLast As String = c.Parties(0).Device
                c.Parties.Clear()
                Report(c, "Cleared", sLast, , sLast)
            End If
            If c.Parties.Count = 0 Then Calls.Remove(c.Id)
            Return ""
        End SyncLock
    End Function

    Public Function Hold(ByVal iCall As Integer, ByVal sDevice As String, Optional ByVal iCause As Integer = -1) As String
        SyncLock Lock
            Dim c As PbxCall = Nothing, p As Party = Find(iCall, sDevice, c)
            If p Is Nothing OrElse p.State <> "Connected" Then Return "invalidConnection"
            p.State = "Held"
            Report(c, "Held", sDevice, iCause)
            Return ""
        End SyncLock
    End Function

    Public Function Retrieve(ByVal iCall As Integer, ByVal sDevice As String) As String
        SyncLock Lock
            Dim c As PbxCall = Nothing, p As Party = Find(iCall, sDevice, c)
            If p Is Nothing OrElse p.State <> "Held" Then Return "invalidConnection"
            p.State = "Connected"
            Report(c, "Retrieved", sDevice)
            Return ""
        End SyncLock
    End Function

    ''' <summary>Holds the call for a consultation and calls sTo; returns the new call's id, or 0.</summary>
    Public Function Consult(ByVal iCall As Integer, ByVal sDevice As String, ByVal sTo As String) As Integer
        SyncLock Lock
            If Len(Hold(iCall, sDevice, 37)) > 0 Then Return 0
            Return MakeCall(sDevice, sTo)
        End SyncLock
    End Function

    ''' <summary>Joins the far end of the held call with the other party of the active call; the
    ''' transferring device leaves both.</summary>
    Public Function Transfer(ByVal iHeld As Integer, ByVal iActive As Integer, ByVal sDevice As String) As String
        SyncLock Lock
            Dim h As PbxCall = Nothing, a As PbxCall = Nothing
            Dim ph As Party = Find(iHeld, sDevice, h), pa As Party = Find(iActive, sDevice, a)
            If ph Is Nothing Or pa Is Nothing Or iHeld = iActive Then Return "invalidConnection"
            Dim pFar As Party = h.Parties.FirstOrDefault(Function(p) p.Device <> sDevice)
            Dim pTarget As Party = a.Parties.FirstOrDefault(Function(p) p.Device <> sDevice)
            If pFar Is Nothing Or pTarget Is Nothing Then Return "invalidConnection"
            h.Parties.Remove(ph)
            a.Parties.Remove(pa)
            a.Parties.Remove(pTarget)
            h.Parties.Add(pTarget)
            h.Called = pTarget.Device
            Calls.Remove(a.Id)
            If pFar.State = "Held" Then pFar.State = "Connected"
            Dim ev As New CallEvent With {.Kind = "Transferred", .CallId = h.Id, .OtherCallId = a.Id, .Device = sDevice, .Subject = sDevice, .Target = pTarget.Device, .Far = pFar.Device, .Caller = h.Caller, .Called = h.Called}
            ev.Devices.AddRange({sDevice, pFar.Device, pTarget.Device})
            Send(ev)
            Return ""
        End SyncLock
    End Function

    ''' <summary>The device hands its call to sTo, which rings, and leaves it.</summary>
    Public Function SingleStepTransfer(ByVal iCall As Integer, ByVal sDevice As String, ByVal sTo As String) As String
        SyncLock Lock
            Dim c As PbxCall = Nothing, p As Party = Find(iCall, sDevice, c)
            If p Is Nothing Then Return "invalidConnection"
            c.Parties.Remove(p)
            Report(c, "Cleared", sDevice, 52, sDevice)
            c.Called = sTo
            Deliver(c, sTo)
            Return ""
        End SyncLock
    End Function

    ''' <summary>A ringing device sends the call on to sTo.</summary>
    Public Function Deflect(ByVal iCall As Integer, ByVal sDevice As String, ByVal sTo As String) As String
        SyncLock Lock
            Dim c As PbxCall = Nothing, p As Party = Find(iCall, sDevice, c)
            If p Is Nothing OrElse p.State <> "Alerting" Then Return "invalidConnection"
            c.Parties.Remove(p)
            Report(c, "Diverted", sDevice, , sDevice)
            Deliver(c, sTo)
            Return ""
        End SyncLock
    End Function

    ''' <summary>Merges the active call into the held one, the device taking part in both.</summary>
    Public Function Conference(ByVal iHeld As Integer, ByVal iActive As Integer, ByVal sDevice As String) As String
        SyncLock Lock
            Dim h As PbxCall = Nothing, a As PbxCall = Nothing
            Dim ph As Party = Find(iHeld, sDevice, h), pa As Party = Find(iActive, sDevice, a)
            If ph Is Nothing Or pa Is Nothing Or iHeld = iActive Then Return "invalidConnection"
            ph.State = "Connected"
            For Each p As Party In a.Parties
                If p.Device <> sDevice Then h.Parties.Add(p)
            Next
            Calls.Remove(a.Id)
            Dim ev As New CallEvent With {.Kind = "Conferenced", .CallId = h.Id, .OtherCallId = a.Id, .Device = sDevice, .Subject = sDevice, .Caller = h.Caller, .Called = h.Called,
                .Target = a.Parties.Where(Function(p) p.Device <> sDevice).Select(Function(p) p.Device).FirstOrDefault()}
            ev.Devices.AddRange(h.Parties.Select(Function(p) p.Device))
            Send(ev)
            ' The consultation call is gone: its connections are reported cleared after the Conferenced
            ' event (018 and 024 read no old connection from it; 024 keeps its events in order for this,
            ' Equipment.vb:1460).
            For Each p As Party In a.Parties
                Dim cl As New CallEvent With {.Kind = "Cleared", .CallId = a.Id, .Device = p.Device, .Subject = p.Device, .Caller = a.Caller, .Called = a.Called}
                cl.Devices.Add(p.Device)
                Send(cl)
            Next
            Return ""
        End SyncLock
    End Function

    Public Function SetDnd(ByVal sDevice As String, ByVal bOn As Boolean) As String
        SyncLock Lock
            Dim d As PbxDevice = Device(sDevice)
            If d Is Nothing Then Return "invalidDevice"
            d.Dnd = bOn
            Dim ev As New CallEvent With {.Kind = "Dnd", .Device = sDevice, .Subject = sDevice, .State = If(bOn, "On", "Off")}
            ev.Devices.Add(sDevice)
            Send(ev)
            Return ""
        End SyncLock
    End Function

    ''' <summary>An empty target turns the forward off.</summary>
    Public Function SetForward(ByVal sDevice As String, ByVal sTo As String) As String
        SyncLock Lock
            Dim d As PbxDevice = Device(sDevice)
            If d Is Nothing Then Return "invalidDevice"
            d.Forward = sTo
            Dim ev As New CallEvent With {.Kind = "Forward", .Device = sDevice, .Subject = sDevice, .Target = sTo, .State = If(Len(sTo) > 0, "On", "Off")}
            ev.Devices.Add(sDevice)
            Send(ev)
            Return ""
        End SyncLock
    End Function
End Class
