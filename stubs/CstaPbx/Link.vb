' Stand-in PBX (stubs/CstaPbx): a CSTA switch on 127.0.0.1 for the CSTA drivers (009, 018, 024, 040),
' which can't reach a real PBX here. This file: one driver's TCP link, in the dialect its driver
' speaks: the framing, the log-on, the ROSE invokes it answers and the event reports it sends.
Imports System.Net.Sockets
Imports System.Threading

Public Class Link
    Private ReadOnly m_Pbx As Pbx
    Private ReadOnly m_Client As TcpClient
    Private ReadOnly m_Stream As NetworkStream
    Private m_Buffer As String = ""
    Private m_Incident As Integer = 0
    ''' <summary>Monitor cross-reference id to device.</summary>
    Public ReadOnly Monitors As New Dictionary(Of Integer, String)

    Public Sub New(ByVal pbx As Pbx, ByVal client As TcpClient)
        m_Pbx = pbx
        m_Client = client
        m_Stream = client.GetStream()
    End Sub

    Private ReadOnly Property Dialect As String
        Get
            Return m_Pbx.Dialect
        End Get
    End Property

    Private ReadOnly Property Sw As Switch
        Get
            Return m_Pbx.Switch
        End Get
    End Property

    Public Sub Run()
        Dim b(4095) As Byte, n As Integer
        Try
            Do
                n = m_Stream.Read(b, 0, b.Length)
                If n <= 0 Then Exit Do
                For i As Integer = 0 To n - 1
                    m_Buffer &= ChrW(b(i))
                Next
                Dim sFrame As String = NextFrame()
                Do While sFrame IsNot Nothing
                    SyncLock Sw.Lock
                        Handle(sFrame)
                    End SyncLock
                    sFrame = NextFrame()
                Loop
            Loop
        Catch ex As Exception
        End Try
        Close()
    End Sub

    Public Sub Close()
        SyncLock Sw.Lock
            Sw.Links.Remove(Me)
        End SyncLock
        m_Client.Close()
    End Sub

#Region "Framing"
    ''' <summary>Cuts the next whole frame's payload off the buffer, or returns Nothing.</summary>
    Private Function NextFrame() As String
        Dim n As Integer, h As Integer
        Select Case Dialect
            Case "siemens"
                ' Anything up to a &H20 or &H26 marker, then a 12-bit length in two bytes.
                Dim p As Integer = m_Buffer.IndexOfAny({ChrW(&H20), ChrW(&H26)})
                If p < 0 Then m_Buffer = "" : Return Nothing
                m_Buffer = m_Buffer.Substring(p)
                If Len(m_Buffer) < 3 Then Return Nothing
                n = (AscW(m_Buffer(1)) And 15) * 256 + AscW(m_Buffer(2))
                h = 3
            Case "opencom"
                ' A &H20 marker, the command (0 log-on, 3 data) and a BER length; the command comes back first.
                Dim p As Integer = m_Buffer.IndexOf(ChrW(&H20))
                If p < 0 Then m_Buffer = "" : Return Nothing
                m_Buffer = m_Buffer.Substring(p)
                n = FrameLength(m_Buffer.Substring(1))
                If n = 0 Then Return Nothing
                Dim sCmd As String = m_Buffer.Substring(1, n)
                m_Buffer = m_Buffer.Substring(n + 1)
                Return sCmd.Substring(0, 1) & Parse(sCmd)(0).Value
            Case "csta2", "scme"
                ' A two-byte big-endian length before each APDU.
                If Len(m_Buffer) < 2 Then Return Nothing
                n = AscW(m_Buffer(0)) * 256 + AscW(m_Buffer(1))
                h = 2
            Case Else
                ' Bare BER APDUs.
                n = FrameLength(m_Buffer)
                If n = 0 Then Return Nothing
                h = 0
        End Select
        If Len(m_Buffer) < h + n Then Return Nothing
        Dim s As String = m_Buffer.Substring(h, n)
        m_Buffer = m_Buffer.Substring(h + n)
        Return s
    End Function

    Private Sub Write(ByVal sPayload As String)
        Dim n As Integer = Len(sPayload)
        Select Case Dialect
            Case "siemens"
                sPayload = ChrW(&H26) & ChrW(&H80 Or (n >> 8)) & ChrW(n And 255) & sPayload
            Case "csta2", "scme"
                sPayload = ChrW(n >> 8) & ChrW(n And 255) & sPayload
            Case "opencom"
                sPayload = ChrW(&H20) & Tlv(3, sPayload)
        End Select
        Dim b(Len(sPayload) - 1) As Byte
        For i As Integer = 0 To b.Length - 1
            b(i) = CByte(AscW(sPayload(i)) And 255)
        Next
        Try
            m_Stream.Write(b, 0, b.Length)
        Catch ex As Exception
        End Try
    End Sub
#End Region

#Region "Requests"
    Private Sub Handle(ByVal sPayload As String)
        If Dialect = "opencom" Then
            ' Command 0 is the log-on, answered with command 1 (and an empty sequence: 024 reads frames of
            ' more than three bytes); the others carry an APDU.
            If AscW(sPayload(0)) = 0 Then
                Dim b() As Byte = {&H20, 1, 2, &H30, 0}
                m_Stream.Write(b, 0, b.Length)
                Exit Sub
            End If
            sPayload = sPayload.Substring(1)
        End If
        Dim l As List(Of Element) = Parse(sPayload)
        If l.Count = 0 Then Exit Sub
        Select Case l(0).Tag
            Case &H60
                ' ACSE AARQ: accepted (result 0) unless the stand-in has a password and it differs.
                Dim iResult As Integer = 0
                If Len(m_Pbx.Password) > 0 AndAlso Not l(0).Leaves().Any(Function(e) e.Tag = 4 And e.Value = m_Pbx.Password) Then iResult = 1
                Write(Tlv(&H61, Tlv(&HA1, Tlv(6, ChrW(&H2B) & ChrW(12) & ChrW(0) & ChrW(&H81) & ChrW(&H5A))) & Tlv(&HA2, Num(2, iResult))))
            Case &HA1
                Invoke(l(0))
        End Select
    End Sub

    ''' <summary>A connection (call id, device) and the plain values of an invoke's arguments, in order.</summary>
    Private Sub Walk(ByVal e As Element, ByVal conns As List(Of KeyValuePair(Of Integer, String)), ByVal plain As List(Of Element))
        If e.Tag = &H6B OrElse (e.Tag = &HA0 AndAlso e.Find(&H6B) Is Nothing AndAlso e.Find(&HA1) IsNot Nothing) Then
            Dim lv As List(Of Element) = e.Leaves()
            If lv.Count = 1 AndAlso lv(0).Tag = &H80 Then ' the device alone (024's OpenCom): its call is found by Invoke
                conns.Add(New KeyValuePair(Of Integer, String)(0, lv(0).Value))
            Else
                conns.Add(New KeyValuePair(Of Integer, String)(CInt(ToLong(lv(0).Value)), If(lv.Count > 1, lv(1).Value, "")))
            End If
        ElseIf e.Tag And &H20 Then
            For Each c As Element In e.Children
                Walk(c, conns, plain)
            Next
        Else
            plain.Add(e)
        End If
    End Sub

    Private Sub Invoke(ByVal apdu As Element)
        Dim ch As List(Of Element) = apdu.Children
        If ch.Count < 2 Then Exit Sub
        Dim sInvoke As String = ch(0).Value
        Dim iOp As Integer = CInt(ToLong(ch(1).Value))
        Dim conns As New List(Of KeyValuePair(Of Integer, String)), plain As New List(Of Element)
        For i As Integer = 2 To ch.Count - 1
            Walk(ch(i), conns, plain)
        Next
        ' A connection named by its device alone is the device's call in the state the service works on: the
        ' ringing one to answer, the held one to retrieve or to join to the active one (transfer, conference),
        ' else the active one.
        For i As Integer = 0 To conns.Count - 1
            If conns(i).Key <> 0 Then Continue For
            Dim sWant As String = If(iOp = 2, "Alerting", If(iOp = 14 OrElse ((iOp = 16 OrElse iOp = 6) AndAlso i = 0), "Held", "Connected"))
            SyncLock Sw.Lock
                Dim l As List(Of KeyValuePair(Of PbxCall, Party)) = Sw.PartiesOf(conns(i).Value)
                conns(i) = New KeyValuePair(Of Integer, String)(l.Where(Function(x) x.Value.State = sWant).Concat(l).Select(Function(x) x.Key.Id).FirstOrDefault(), conns(i).Value)
            End SyncLock
        Next
        Dim sDevice As String = plain.Where(Function(e) e.Tag = &H80).Select(Function(e) e.Value).FirstOrDefault()
        Dim sTo As String = plain.Where(Function(e) e.Tag = &H80).Select(Function(e) e.Value).Skip(1).FirstOrDefault()
        Dim c0 As KeyValuePair(Of Integer, String) = conns.FirstOrDefault()
        Dim sError As String = "", sResult As String = ""
        If sTo Is Nothing And conns.Count > 0 Then sTo = sDevice

        Select Case iOp
            Case 71 ' MonitorStart
                If Sw.Device(sDevice) Is Nothing Then
                    sError = "invalidDevice"
                Else
                    Dim x As Integer = Sw.NewMonitorId()
                    Monitors(x) = sDevice
                    sResult = Num(&H55, x, 2)
                End If
            Case 73 ' MonitorStop
                Dim x As Integer = CInt(ToLong(plain.Where(Function(e) e.Tag = &H55).Select(Function(e) e.Value).FirstOrDefault()))
                If Not Monitors.Remove(x) Then sError = "invalidCrossRef"
            Case 74 ' SnapshotDevice
                If Sw.Device(sDevice) Is Nothing Then
                    sError = "invalidDevice"
                Else
                    For Each kv As KeyValuePair(Of PbxCall, Party) In Sw.PartiesOf(sDevice).Take(1)
                        sResult = Conn(kv.Key.Id, sDevice) & Num(&H4E, StateCode(kv.Value.State))
                    Next
                End If
            Case 10 ' MakeCall
                Dim iCall As Integer = Sw.MakeCall(sDevice, sTo)
                If iCall = 0 Then sError = "invalidDevice" Else sResult = Conn(iCall, sDevice)
            Case 2
                sError = Sw.Answer(c0.Key, c0.Value)
            Case 5
                sError = Sw.Clear(c0.Key, c0.Value)
            Case 9
                sError = Sw.Hold(c0.Key, c0.Value)
            Case 14
                sError = Sw.Retrieve(c0.Key, c0.Value)
            Case 7 ' ConsultationCall
                Dim iCall As Integer = Sw.Consult(c0.Key, c0.Value, sTo)
                If iCall = 0 Then sError = "invalidConnection" Else sResult = Conn(iCall, c0.Value)
            Case 13 ' ReconnectCall: clear the consultation, take the held call back
                If conns.Count < 2 Then
                    sError = "invalidConnection"
                Else
                    sError = Sw.Clear(c0.Key, c0.Value)
                    If sError = "" Then sError = Sw.Retrieve(conns(1).Key, conns(1).Value)
                End If
            Case 16, 6 ' TransferCall, ConferenceCall: the held call, then the active one
                If conns.Count < 2 Then
                    sError = "invalidConnection"
                Else
                    Dim h As KeyValuePair(Of Integer, String) = If(Sw.StateIn(c0.Key, c0.Value) = "Held", c0, conns(1))
                    Dim a As KeyValuePair(Of Integer, String) = If(Sw.StateIn(c0.Key, c0.Value) = "Held", conns(1), c0)
                    sError = If(iOp = 16, Sw.Transfer(h.Key, a.Key, h.Value), Sw.Conference(h.Key, a.Key, h.Value))
                End If
            Case 50 ' SingleStepTransfer
                sError = Sw.SingleStepTransfer(c0.Key, c0.Value, sTo)
            Case 8, 218 ' Divert / Deflect
                sError = Sw.Deflect(c0.Key, c0.Value, sTo)
            Case 316 ' Set DND: device, on (non-zero) or off
                sError = Sw.SetDnd(sDevice, plain.Any(Function(e) e.Tag = 1 AndAlso ToLong(e.Value) <> 0))
            Case 317 ' Set forward: device, on or off, target
                Dim bOn As Boolean = plain.Any(Function(e) e.Tag = 1 AndAlso ToLong(e.Value) <> 0)
                sError = Sw.SetForward(sDevice, If(bOn, sTo, ""))
            Case 15 ' SetFeature: device and a DND flag (&H81), or enumerated 0 = on / 1 = off and the forward target
                Dim eDnd As Element = plain.FirstOrDefault(Function(e) e.Tag = &H81)
                Dim sTarget As String = plain.Where(Function(e) e.Tag = &H16).Select(Function(e) e.Value).FirstOrDefault()
                Dim bOff As Boolean = plain.Any(Function(e) e.Tag = &HA AndAlso ToLong(e.Value) = 1)
                sError = If(eDnd IsNot Nothing, Sw.SetDnd(sDevice, ToLong(eDnd.Value) <> 0), Sw.SetForward(sDevice, If(bOff, "", sTarget)))
            Case 51 ' EscapeService (024's directory request): the extensions as the switch's private data, one active entry each
                Dim sDir As String = ""
                For Each d As PbxDevice In Sw.Devices
                    sDir &= Tlv(&H30, Num(2, 0) & Tlv(&H80, d.ShortName) & Num(2, 1) & Num(2, Sw.Devices.IndexOf(d) + 1))
                Next
                sResult = Tlv(&H7E, Tlv(&HA1, Tlv(6, ChrW(&H2B) & ChrW(6) & ChrW(1) & ChrW(4) & ChrW(1) & ChrW(&H81) & ChrW(&HCC) & ChrW(&H1A)) & Tlv(&HA8, sDir)))
            Case 12 ' QueryDevice: device, feature 1 DND / 2 forward
                Dim d As PbxDevice = Sw.Device(sDevice)
                If d Is Nothing Then
                    sError = "invalidDevice"
                ElseIf plain.Any(Function(e) e.Tag = &HA AndAlso ToLong(e.Value) = 2) Then
                    sResult = If(Len(d.Forward) > 0, Num(&HA, 0) & Tlv(&H86, d.Forward), Num(&HA, 1))
                Else
                    sResult = Num(&H81, If(d.Dnd, 255, 0))
                End If
        End Select

        If Len(sError) > 0 Then
            Write(Tlv(&HA3, Tlv(2, sInvoke) & Num(2, 12)))
        Else
            Write(Tlv(&HA2, Tlv(2, sInvoke) & Tlv(&H30, Num(2, iOp) & sResult)))
        End If
    End Sub
#End Region

#Region "Events"
    Private Shared Function StateCode(ByVal sState As String) As Integer
        Select Case sState
            Case "Initiated" : Return 1
            Case "Alerting" : Return 2
            Case "Connected" : Return 3
            Case "Held" : Return 4
            Case "Queued" : Return 5
        End Select
        Return 0
    End Function

    ''' <summary>A connection id in the dialect's form.</summary>
    Private Function Conn(ByVal iCall As Integer, ByVal sDevice As String) As String
        If Dialect = "siemens" Then Return Tlv(&H6B, Tlv(&H30, Num(&H80, iCall, 2) & Tlv(&HA1, Tlv(&H30, Tlv(&H80, sDevice)))))
        Return Tlv(&H6B, Num(&H82, iCall, 2) & Tlv(&H80, sDevice))
    End Function

    Private Shared Function Dev(ByVal iTag As Integer, ByVal sDevice As String) As String
        Return Tlv(iTag, Tlv(&H80, sDevice))
    End Function

    ''' <summary>Sends the event to each of this link's monitors on a device it concerns.</summary>
    Public Sub Deliver(ByVal ev As CallEvent)
        For Each kv As KeyValuePair(Of Integer, String) In Monitors.ToArray()
            If ev.Devices.Contains(kv.Value) Then
                Dim sBody As String = Encode(ev, kv.Value)
                If Len(sBody) = 0 Then Continue For
                m_Incident += 1
                Write(Tlv(&HA1, Num(2, m_Incident) & Num(2, 21) & Tlv(&H30, Num(&H55, kv.Key, 2) & sBody)))
            End If
        Next
    End Sub

    ''' <summary>The event as the monitor of sMonitored sees it: its own part in the call goes in
    ''' the local connection state and, for a transfer, its own old call comes first.</summary>
    Private Function Encode(ByVal ev As CallEvent, ByVal sMonitored As String) As String
        Dim bSiemens As Boolean = (Dialect = "siemens")
        Dim iState As Integer = StateCode(Sw.StateIn(ev.CallId, sMonitored))
        Select Case ev.Kind
            Case "Dnd"
                If bSiemens Then Return Tlv(&HA1, Tlv(&HAB, Dev(&H63, ev.Device) & Num(1, If(ev.State = "On", 255, 0))))
                Return Tlv(&HA1, Tlv(&HA2, Num(1, If(ev.State = "On", 1, 0))))
            Case "Forward"
                If bSiemens Then Return Tlv(&HA1, Tlv(&HAC, Dev(&H63, ev.Device) & Num(1, If(ev.State = "On", 255, 0)) & If(ev.State = "On", Tlv(&H80, ev.Target), "")))
                If Dialect = "solvimex" Then Return Tlv(&HA1, Tlv(&HA3, Num(&HA, If(ev.State = "On", 0, 1)) & If(ev.State = "On", Tlv(&H16, ev.Target), "")))
                Return Tlv(&HA1, Tlv(&HA3, If(ev.State = "On", Tlv(&H16, ev.Target), "")))
            Case "Transferred"
                Dim iOwn As Integer = If(sMonitored = ev.Target, ev.OtherCallId, ev.CallId)
                Dim iOther As Integer = If(iOwn = ev.CallId, ev.OtherCallId, ev.CallId)
                If bSiemens Then
                    Return Tlv(&HA0, Tlv(&HB1, Conn(iOwn, ev.Subject) & Tlv(&HA0, Mid(Conn(iOther, ev.Subject), 3)) & Dev(&H63, ev.Subject) & Dev(&H63, ev.Target) _
                        & Tlv(&HA1, Tlv(&H30, Tlv(&HA0, Conn(ev.CallId, ev.Far)) & Tlv(&HA1, Conn(ev.CallId, ev.Far)) & Tlv(&HA2, Tlv(&H80, ev.Far)))) & Num(&H4E, iState)))
                End If
                If Dialect = "solvimex" Then
                    Return Tlv(&HA0, Tlv(&HAD, Conn(iOwn, ev.Subject) & Conn(iOther, ev.Subject) & Dev(&H63, ev.Subject) & Dev(&H63, ev.Target) _
                        & Tlv(&H30, Tlv(&H30, Conn(ev.CallId, ev.Far) & Conn(ev.CallId, ev.Far))) & Num(&H4E, iState)))
                End If
                ' csta2 and scme: the connection the target now holds, under &H6C (024) and in the
                ' calls list &HA6 with the far end and the target (040).
                Return Tlv(&HA0, Tlv(&HAD, Conn(iOwn, ev.Subject) & Conn(iOther, ev.Subject) & Dev(&H63, ev.Subject) & Dev(&H63, ev.Target) _
                    & Tlv(&H6C, Conn(ev.CallId, ev.Target)) & Tlv(&HA6, Conn(ev.CallId, ev.Target) & Tlv(&H80, ev.Far) & Tlv(&H80, ev.Target)) & Num(&H4E, iState)))
            Case "Conferenced"
                ' The old calls, the conferencing device, the added party, and each party's connection in the conference.
                Dim sList As String = Tlv(&H30, String.Concat(ev.Devices.Select(Function(d) Tlv(&H30, Tlv(&HA0, Conn(ev.CallId, d))))))
                If bSiemens Then
                    ' 009: the added party's own old call first (it clears it), the conference connection as ConnectionConnectionId.
                    Dim iOwn As Integer = If(sMonitored = ev.Target, ev.OtherCallId, ev.CallId)
                    Dim iOther As Integer = If(iOwn = ev.CallId, ev.OtherCallId, ev.CallId)
                    Return Tlv(&HA0, Tlv(&HA2, Conn(iOwn, ev.Subject) & Tlv(&HA0, Mid(Conn(iOther, ev.Subject), 3)) _
                        & Dev(&H63, ev.Subject) & Dev(&H63, ev.Target) & sList & Num(&H4E, iState)))
                End If
                ' 018 takes the event for the device of its first connection, 024 for its subject: the monitored
                ' device's connection in the conference comes first, and in csta2 its device is the subject.
                Return Tlv(&HA0, Tlv(&HA1, Conn(ev.CallId, sMonitored) & Conn(ev.OtherCallId, ev.Subject) & Dev(&H63, If(Dialect = "solvimex", ev.Subject, sMonitored)) _
                    & Dev(&H63, ev.Target) & sList & Num(&H4E, iState)))
            Case "Cleared"
                ' 024 ends its device's connection on any Cleared event of the call: a party that stays in it is not told.
                If (Dialect = "csta2" Or Dialect = "opencom") AndAlso sMonitored <> ev.Device AndAlso iState <> 0 Then Return ""
        End Select

        Dim iTag As Integer
        Select Case ev.Kind
            Case "ServiceInitiated" : iTag = If(bSiemens, &HB0, &HAC)
            Case "Originated" : iTag = If(bSiemens, &HAD, &HA9)
            Case "Delivered" : iTag = If(bSiemens, &HA4, &HA3)
            Case "Established" : iTag = If(bSiemens, &HA7, &HA5)
            Case "Held" : iTag = If(bSiemens, &HA9, &HA7)
            Case "Retrieved" : iTag = If(bSiemens, &HAF, &HAB)
            Case "Cleared" : iTag = If(bSiemens, &HA3, &HA2)
            Case "Diverted" : iTag = If(bSiemens, &HA6, &HA4)
            Case "Network" : iTag = If(bSiemens, &HAB, &HA8)
            Case Else : Return ""
        End Select
        Return Tlv(&HA0, Tlv(iTag, Conn(ev.CallId, ev.Device) & Dev(&H63, ev.Subject) & Dev(&H61, ev.Caller) & Dev(&H62, ev.Called) _
            & Num(&H4E, iState) & If(ev.Cause >= 0, Num(&HA, ev.Cause), "")))
    End Function
#End Region
End Class
