' Stand-in PBX (stubs/CstaPbx): a CSTA switch on 127.0.0.1 for the CSTA drivers (009, 018, 024, 040),
' which can't reach a real PBX here. This file: its SNMP v1 agent, which answers GET, GET-NEXT and
' SET for the directory tables the drivers walk, the model the Solvimex driver reads, and the DND
' flag it sets.
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Public Class SnmpAgent
    Private ReadOnly m_Switch As Switch
    Private ReadOnly m_Community As String
    Private m_Udp As UdpClient
    Private Const Siemens As String = "1.3.6.1.4.1.231.7.2.9.8.5.1"
    Private Const Solvimex As String = "1.3.6.1.4.1.186.1.22"

    Public Sub New(ByVal sw As Switch, ByVal sCommunity As String)
        m_Switch = sw
        m_Community = sCommunity
    End Sub

    Public Sub Start(ByVal sIp As String, ByVal iPort As Integer)
        m_Udp = New UdpClient(New IPEndPoint(IPAddress.Parse(sIp), iPort))
        Dim t As New Thread(AddressOf Run) With {.IsBackground = True}
        t.Start()
    End Sub

    Public Sub [Stop]()
        m_Udp.Close()
    End Sub

    ''' <summary>The values the agent serves, by OID: per extension i, .2.i its number, .3.i its
    ''' number again and .5.i its name; and the Solvimex model string.</summary>
    Private Function Table() As SortedDictionary(Of String, String)
        Dim t As New SortedDictionary(Of String, String)(New OidOrder)
        Dim i As Integer = 0
        SyncLock m_Switch.Lock
            For Each d As PbxDevice In m_Switch.Devices
                i += 1
                t(Siemens & ".2." & i) = d.ShortName
                t(Siemens & ".3." & i) = d.ShortName
                t(Siemens & ".5." & i) = d.Name
            Next
        End SyncLock
        t(Solvimex & ".7.2.1.0") = "G-5031012345"
        Return t
    End Function

    Private Class OidOrder
        Implements IComparer(Of String)
        Public Function Compare(ByVal a As String, ByVal b As String) As Integer Implements IComparer(Of String).Compare
            Dim x() As String = a.Split("."c), y() As String = b.Split("."c)
            For i As Integer = 0 To Math.Min(x.Length, y.Length) - 1
                Dim c As Integer = CLng(x(i)).CompareTo(CLng(y(i)))
                If c <> 0 Then Return c
            Next
            Return x.Length.CompareTo(y.Length)
        End Function
    End Class

    Private Shared Function OidText(ByVal s As String) As String
        Dim l As New List(Of Long), v As Long = 0
        For Each c As Char In s
            v = v * 128 + (AscW(c) And 127)
            If AscW(c) < 128 Then l.Add(v) : v = 0
        Next
        If l.Count > 0 Then l.Insert(1, l(0) Mod 40) : l(0) \= 40
        Return String.Join(".", l)
    End Function

    Private Shared Function OidBytes(ByVal sOid As String) As String
        Dim p() As Long = sOid.Split("."c).Select(Function(x) CLng(x)).ToArray()
        Dim s As String = ChrW(CInt(p(0) * 40 + p(1)))
        For i As Integer = 2 To p.Length - 1
            Dim v As Long = p(i), t As String = ChrW(CInt(v And 127))
            v >>= 7
            Do While v > 0
                t = ChrW(CInt(128 Or (v And 127))) & t
                v >>= 7
            Loop
            s &= t
        Next
        Return s
    End Function

    Private Sub Run()
        Dim from As New IPEndPoint(IPAddress.Any, 0)
        Try
            Do
                Dim b() As Byte = m_Udp.Receive(from)
                Dim s As String = New String(b.Select(Function(x) ChrW(x)).ToArray())
                Dim r As String = Answer(s)
                If Len(r) = 0 Then Continue Do
                Dim o() As Byte = r.Select(Function(c) CByte(AscW(c) And 255)).ToArray()
                m_Udp.Send(o, o.Length, from)
            Loop
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>The reply to one message, or "" for none (a wrong community gets none).</summary>
    Private Function Answer(ByVal sMessage As String) As String
        Dim msg As List(Of Element) = Parse(sMessage)
        If msg.Count = 0 Then Return ""
        Dim top As List(Of Element) = msg(0).Children
        If top.Count < 3 OrElse top(1).Value <> m_Community Then Return ""
        Dim pdu As Element = top(2), f As List(Of Element) = pdu.Children
        If f.Count < 4 Then Return ""
        Dim vb As Element = f(3).Children.FirstOrDefault()
        If vb Is Nothing Then Return ""
        Dim sOid As String = OidText(vb.Children(0).Value), sValue As String = Nothing
        Dim t As SortedDictionary(Of String, String) = Table()
        Select Case pdu.Tag
            Case &HA0
                t.TryGetValue(sOid, sValue)
            Case &HA1
                Dim sNext As String = t.Keys.FirstOrDefault(Function(k) New OidOrder().Compare(k, sOid) > 0)
                If sNext IsNot Nothing Then sOid = sNext : sValue = t(sNext)
            Case &HA3
                ' The Solvimex DND flag of an extension: .3.4.4.1.1.2.<length>.<characters>, 2 on, 1 off.
                Dim sKey As String = Solvimex & ".3.4.4.1.1.2."
                If sOid.StartsWith(sKey) Then
                    Dim sDevice As String = String.Join("", sOid.Substring(Len(sKey)).Split("."c).Skip(1).Select(Function(x) ChrW(CInt(x))))
                    If m_Switch.SetDnd(sDevice, ToLong(vb.Children(1).Value) = 2) = "" Then sValue = ToLong(vb.Children(1).Value) & ""
                End If
        End Select
        Dim sBind As String = Tlv(6, OidBytes(sOid)) & If(sValue Is Nothing, Tlv(5, ""), Tlv(4, sValue))
        Dim sPdu As String = Tlv(&HA2, Tlv(2, f(0).Value) & Num(2, If(sValue Is Nothing And pdu.Tag <> &HA1, 2, 0)) & Num(2, 0) & Tlv(&H30, Tlv(&H30, sBind)))
        ' The outer length always takes the long form, which the drivers' parsers expect.
        Dim sBody As String = Tlv(2, top(0).Value) & Tlv(4, m_Community) & sPdu
        Return ChrW(&H30) & ChrW(&H81) & ChrW(Len(sBody)) & sBody
    End Function
End Class
