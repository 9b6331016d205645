' Reads an extension directory from an SNMP agent by sending one SNMPv1 GetRequest per table cell
' and collecting the answers into a dbPacket tree. GetSnmpDirectory1 drives SnmpQuery1, which owns
' one UDP socket bound to an ephemeral local port and connected to the agent on port 161. Each
' Request builds a BER message with RequestPdu and Pack, turns it into bytes with GetBytes, sends
' it and blocks until the receive callback stores a datagram in m_Bytes and signals the event.
' ProcessResponse then hands those bytes to Csta.ParseAsn. Dispose comes last so the socket closes
' and the callback stops re-arming.
Imports System.IO
Imports System.Text
Imports System.Net
Imports System.Security
Imports System.Net.Sockets
Imports Microsoft.VisualBasic.FileIO

Module Snmp1

    ''' <summary>
    ''' Tries row indexes 0 to 999 and reads cells .2, .3 and .5 of each row with separate Gets. The
    ''' first row with no reply, an empty value or "0" ends the walk, so rows after a gap are never
    ''' read. Each row becomes a Device packet under Extensions, named by its index.
    ''' </summary>
    Public Function GetSnmpDirectory1(ByVal sIp As String) As UCClient.dbPacket
        On Error GoTo err_handler

        Dim pDirectory As New UCClient.dbPacket("Directory")
        Dim pExtensions As UCClient.dbPacket = pDirectory.SubPacket("Extensions", True)
        Dim pUser As UCClient.dbPacket
        Dim pDevice As UCClient.dbPacket
        Dim sValue As String
        Dim sckSnmp As New SnmpQuery1(sIp, 161)

        For i As Integer = 0 To 999
            pUser = sckSnmp.Request("43.6.1.4.1.231.7.2.9.8.5.1.2." & i)
            If pUser Is Nothing Then Exit For
            sValue = pUser.Value("snmpValue")
            ' An empty or "0" value is taken as the end of the table.
            If Len(sValue) = 0 Or sValue = "0" Then Exit For

            pDevice = New UCClient.dbPacket("Device" & i)

            ' Colons and semicolons are escaped, so "a:b;c" becomes "a#b*c".
            pDevice.Value("ShortName") = Replace(Replace(sValue, ":", "#"), ";", "*")

            pUser = sckSnmp.Request("43.6.1.4.1.231.7.2.9.8.5.1.3." & i)

            If Not pUser Is Nothing Then
                sValue = pUser.Value("snmpValue")
                ' The raw .3 value is compared with the already escaped ShortName, and DDI is set
                ' only when they differ.
                If sValue <> pDevice.Value("ShortName") Then
                    pDevice.Value("DDI") = Replace(Replace(sValue, ":", "#"), ";", "*")
                End If
            End If

            pUser = sckSnmp.Request("43.6.1.4.1.231.7.2.9.8.5.1.5." & i)
            If Not pUser Is Nothing Then
                ' Name is stored as received, without escaping.
                pDevice.Value("Name") = pUser.Value("snmpValue")
            End If

            pDevice.Value("Tentative") = "1"

            pExtensions.Append(pDevice)
        Next

        sckSnmp.Dispose()
        Return pDirectory
err_handler:
        DealError(Err.Description & " @ GetSnmpDirectory")
        Resume Next
    End Function

End Module

''' <summary>
''' The caller thread in Request and the thread-pool receive callback share m_Bytes and the event,
''' so only one request may be outstanding at a time.
''' </summary>
Class SnmpQuery1
    Implements IDisposable

    Private sckUdp As New UdpClient
    Private mrUdp As New System.Threading.ManualResetEvent(False)
    ''' <summary>
    ''' Holds the last datagram received; the callback writes it and Request reads it after the
    ''' event fires.
    ''' </summary>
    Private m_Bytes() As Byte
    ''' <summary>
    ''' Set by Dispose so the callback ignores the completion raised when the socket closes.
    ''' </summary>
    Private m_Quit As Boolean = False

    ''' <summary>
    ''' Receiving starts before Connect so a reply cannot arrive unobserved. Connect makes the agent
    ''' the default destination for Send and makes the socket drop datagrams from other hosts.
    ''' </summary>
    Public Sub New(ByVal sIp As String, ByVal iPort As Integer)
        On Error GoTo err_handler
        'receive data from any port on this machine
        sckUdp.Client.Bind(New IPEndPoint(System.Net.IPAddress.Any, 0))
        'setup async receive
        sckUdp.BeginReceive(AddressOf sckRec_DataReceived, sckUdp)
        'connect to the remote host so sending is easier
        sckUdp.Connect(sIp, iPort)
        Exit Sub
err_handler:
        DealError(Err.Description & " @ SnmpQuery.New")
        Resume Next
    End Sub

    Public Sub Dispose() Implements System.IDisposable.Dispose
        On Error GoTo err_handler
        m_Quit = True
        sckUdp.Close()
        Exit Sub
err_handler:
        DealError(Err.Description & " @ SnmpQuery.Dispose")
        Resume Next
    End Sub

    Public Function Request(ByVal sOid As String) As UCClient.dbPacket
        On Error GoTo err_handler

        ' The callback replaces this on a reply. On a timeout ProcessResponse is not reached and
        ' Nothing is returned.
        m_Bytes = New Byte(0) {}
        ' Send Snmp query
        Dim rbytes As Byte() = GetBytes(RequestPdu(sOid))
        ' The event is reset before sending so an earlier signal cannot end this wait. Whatever
        ' datagram arrives next is taken as the answer.
        mrUdp.Reset()
        sckUdp.Send(rbytes, rbytes.Length)
        If mrUdp.WaitOne(4000) Then
            Return ProcessResponse(m_Bytes)
        End If
        Return Nothing
err_handler:
        DealError(Err.Description & " @ SnmpQuery.Request")
        Resume Next
    End Function

    Public Function ProcessResponse(ByVal Bytes() As Byte)
        On Error GoTo err_handler
        Dim pResponse As New UCClient.dbPacket("Snmp")
        Dim sTemp As New StringBuilder

        ' Each byte becomes one character of the same code. Byte 0 is skipped here and Mid(..., 3)
        ' drops two more, so ParseAsn sees the message from its fourth byte on.
        For i As Integer = 1 To Bytes.Length - 1
            sTemp.Append(ChrW(Bytes(i)))
        Next
        Csta.ParseAsn(Mid(sTemp.ToString, 3), "snmp", 0, "Community", pResponse)

        Return pResponse
err_handler:
        DealError(Err.Description & " @ SnmpQuery.ProcessResponse")
        Resume Next
    End Function

    ''' <summary>
    ''' Runs on a thread-pool thread for each datagram. After storing the bytes and signalling
    ''' Request it starts the next receive, so the socket keeps listening until Dispose sets m_Quit.
    ''' </summary>
    Public Sub sckRec_DataReceived(ByVal ar As IAsyncResult)
        On Error GoTo err_handler

        Dim sckTemp As UdpClient
        sckTemp = CType(ar.AsyncState, UdpClient)
        If m_Quit Then Exit Sub
        If sckTemp.Client Is Nothing Then Exit Sub
        'end receive, pass it the socket that received the data
        m_Bytes = sckTemp.EndReceive(ar, CType(sckTemp.Client.LocalEndPoint, System.Net.IPEndPoint))
        mrUdp.Set()
        'setup for another receive
        sckTemp.BeginReceive(AddressOf sckRec_DataReceived, sckTemp)

        Exit Sub
err_handler:
        DealError(Err.Description & " @ SnmpQuery.sckRec_DataReceived")
        Resume Next
    End Sub

    ''' <summary>
    ''' Builds an SNMPv1 GetRequest from the inside out. The OID (tag 6) with a NULL value (tag 5)
    ''' forms the varbind, and two SEQUENCEs (tag 48) make it a varbind list. Then come the request
    ''' id, error status and error index INTEGERs (tag 2), the GetRequest tag A0, community
    ''' "public", version 0 and the outer SEQUENCE.
    ''' </summary>
    Public Function RequestPdu(ByVal t As String) As String
        On Error GoTo err_handler

        Dim iValue As Integer

        Dim sRequest As String = ""
        ' Dots become spaces so each arc can be cut off in turn at the next space.
        t = Trim(Replace(t, ".", " "))
        Do While Len(t) > 0

            iValue = Val(Left(t, InStr(t & " ", " ") - 1))

            ' Arcs of 128 and up become two bytes with the high bit set on the first. For 231 that
            ' gives 128 + 1 = 129, then 231 Mod 128 = 103.
            If iValue >= 128 Then
                sRequest = sRequest & ChrW(128 + Int(iValue / 128))
                sRequest = sRequest & ChrW(iValue Mod 128)
            Else
                sRequest = sRequest & ChrW(iValue)
            End If

            t = Mid(t, InStr(t & " ", " ") + 1)
        Loop

        sRequest = Pack(6, sRequest)

        sRequest = sRequest & Pack(5, "")
        sRequest = Pack(48, sRequest)
        sRequest = Pack(48, sRequest)
        sRequest = Pack(2, Chr(0)) & Pack(2, Chr(0)) & sRequest
        ' The request id is an INTEGER with no content bytes.
        sRequest = Pack(2, "") & sRequest
        sRequest = Pack(&HA0, sRequest)
        sRequest = Pack(4, "public") & sRequest
        sRequest = Pack(2, Chr(0)) & sRequest
        sRequest = Pack(48, sRequest)
        Return sRequest
err_handler:
        DealError(Err.Description & " @ SnmpQuery.RequestPdu")
        Resume Next
    End Function

    ''' <summary>
    ''' Writes the type, then one length character holding Len(sText), then the text. A single
    ''' length character is the BER short form, which covers contents up to 127 characters.
    ''' </summary>
    Public Function Pack(ByVal iType As Integer, ByVal sText As String)
        On Error GoTo err_handler

        Return ChrW(iType) & ChrW(Len(sText)) & sText

err_handler:
        DealError(Err.Description & " @ SnmpQuery.Pack")
        Resume Next
    End Function

    ''' <summary>
    ''' Maps each character code to one byte. An empty string yields a zero-length array because the
    ''' upper bound becomes -1.
    ''' </summary>
    Public Function GetBytes(ByVal sData As String) As Byte()

        On Error GoTo err_handler

        Dim bytes(Len(sData) - 1) As Byte

        For i As Integer = 1 To Len(sData)
            bytes(i - 1) = AscW(Mid$(sData, i, 1))
        Next

        Return bytes

err_handler:
        DealError(Err.Description & " @ SnmpQuery.GetBytes")
        Resume Next
    End Function

End Class
