' Stand-in PBX (stubs/CstaPbx): a CSTA switch on 127.0.0.1 for the CSTA drivers (009, 018, 024, 040),
' which can't reach a real PBX here. This file: the listener that takes the drivers' links, and
' the program that starts it with its SNMP agent from the command line.
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Public Class Pbx
    Public ReadOnly Switch As Switch
    ''' <summary>siemens (009), solvimex (018), csta2 (024 Intelbras), opencom (024 OpenCom), scme (040).</summary>
    Public Dialect As String
    ''' <summary>When set, an ACSE log-on must carry it.</summary>
    Public Password As String = ""
    Private m_Listener As TcpListener

    Public Sub New(ByVal sDialect As String, ByVal sDevices As String)
        Dialect = LCase(sDialect)
        Switch = New Switch(sDevices)
    End Sub

    Public Sub Start(ByVal sIp As String, ByVal iPort As Integer)
        m_Listener = New TcpListener(IPAddress.Parse(sIp), iPort)
        m_Listener.Start()
        Dim t As New Thread(AddressOf Accept) With {.IsBackground = True}
        t.Start()
    End Sub

    ''' <summary>Closes the listener and every link, as a switch that goes away would.</summary>
    Public Sub [Stop]()
        If m_Listener IsNot Nothing Then m_Listener.Stop()
        Dim links() As Link
        SyncLock Switch.Lock
            links = Switch.Links.ToArray()
        End SyncLock
        For Each l As Link In links
            l.Close()
        Next
    End Sub

    Private Sub Accept()
        Try
            Do
                Dim c As TcpClient = m_Listener.AcceptTcpClient()
                Dim l As New Link(Me, c)
                SyncLock Switch.Lock
                    Switch.Links.Add(l)
                End SyncLock
                Dim t As New Thread(AddressOf l.Run) With {.IsBackground = True}
                t.Start()
            Loop
        Catch ex As Exception
        End Try
    End Sub
End Class

Module Program
    ''' <summary>
    ''' CstaPbx -dialect=siemens|solvimex|csta2|scme -ip=127.0.0.1 -port=7001 -devices=201:Name,202:Name
    ''' [-community=public] [-snmp=1] [-password=x] [-http=80]. Runs until it is ended, its input closed or not.
    ''' </summary>
    Sub Main(ByVal args() As String)
        Dim o As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each a As String In args
            Dim p As Integer = a.IndexOf("="c)
            If p > 0 Then o(a.Substring(0, p).TrimStart("-"c)) = a.Substring(p + 1)
        Next
        Dim Get_ As Func(Of String, String, String) = Function(k, d) If(o.ContainsKey(k), o(k), d)
        Dim pbx As New Pbx(Get_("dialect", "siemens"), Get_("devices", "201,202,203,204"))
        pbx.Password = Get_("password", "")
        pbx.Start(Get_("ip", "127.0.0.1"), CInt(Get_("port", "7001")))
        If Get_("snmp", "1") <> "0" Then
            Dim a As New SnmpAgent(pbx.Switch, Get_("community", "public"))
            a.Start(Get_("ip", "127.0.0.1"), CInt(Get_("snmpport", "161")))
        End If
        If o.ContainsKey("http") Then Call New WebPages(pbx.Switch).Start(Get_("ip", "127.0.0.1"), CInt(o("http")))
        Console.WriteLine("CstaPbx " & pbx.Dialect & " on " & Get_("ip", "127.0.0.1") & ":" & Get_("port", "7001"))
        Thread.Sleep(Timeout.Infinite)
    End Sub
End Module
