' Reads an SNMP agent's extension table by walking one column with GetNext requests and fetching
' the matching cells of each row; it also sends single-value SetRequests. GetSnmpDirectory drives
' SnmpQuery, which keeps one UDP socket and a ManualResetEvent shared with its receive callback.
' Each Request builds a BER message with RequestPdu and the module's Pack and GetBytes, then
' blocks up to four seconds for a reply. ProcessResponse decodes the reply and rewrites the
' returned OID into dotted decimal, so the walk can compare and rewrite it. snmpSetData uses its
' own short-lived socket and waits for no reply.
Imports System.IO
Imports System.Text
Imports System.Net
Imports System.Security
Imports System.Net.Sockets
Imports Microsoft.VisualBasic.FileIO

Module modSiemens
    Friend m_Is4000 As Boolean = False
End Module

Module Snmp

    ''' <summary>
    ''' Walks the .5.1.2 column with GetNext, starting from the bare column OID, for at most 501
    ''' rows. For each returned row OID it also fetches the .3 and .5 cells of that row with plain
    ''' Gets. Each walked row is appended to Extensions as DeviceN, and nothing is added to Groups
    ''' here.
    ''' </summary>
    Public Function GetSnmpDirectory(ByVal sIp As String, ByVal sCommunity As String) As UCClient.dbPacket
        On Error GoTo err_handler

        Dim pDirectory As New UCClient.dbPacket("Directory")
        Dim pExtensions As UCClient.dbPacket = pDirectory.SubPacket("Extensions", True)
        Dim pGroups As UCClient.dbPacket = pDirectory.SubPacket("Groups", True)
        Dim pUser As UCClient.dbPacket
        Dim pDevice As UCClient.dbPacket
        Dim sOid, sNextOid, sValue, sNext As String
        ' Starts at 0 and counts appended devices, giving each a distinct name.
        Dim lIndex As Integer
        Dim sckSnmp As New SnmpQuery(sIp, 161, sCommunity)

        ' The loop is bounded at 1, so only the first case sets sOid.
        For i As Integer = 1 To 1

            Select Case i
                Case 1
                    sOid = "43.6.1.4.1.231.7.2.9.8.5.1.2"
                Case 2
                    sOid = "43.6.1.4.1.231.7.2.9.8.5.1.3"
                Case 3
                    sOid = "43.6.1.4.1.231.7.2.9.8.5.1.5"
            End Select

            sNextOid = sOid
            For n As Integer = 0 To 500
                pUser = sckSnmp.Request(sNextOid, True)
                If pUser Is Nothing Then Exit For
                ' The dotted-decimal OID of the returned row becomes the starting point of the
                ' next GetNext.
                sNextOid = pUser.Value("snmpDefinition")
                ' Once the agent answers with an OID that no longer contains the column prefix,
                ' the walk has left the column and stops. Both strings share one form because
                ' ProcessResponse turns every OID byte into a decimal arc.
                If InStr(sNextOid, sOid) = 0 Then Exit For
                sValue = pUser.Value("snmpValue")
                ' An empty or "0" value also ends the walk.
                If Len(sValue) = 0 Or sValue = "0" Then Exit For

                pDevice = New UCClient.dbPacket("Device" & lIndex)

                pDevice.Value("ShortName") = Replace(Replace(sValue, ":", "#"), ";", "*")

                ' Swapping the column part of the row OID addresses the same row in another
                ' column, so ...5.1.2.7 becomes ...5.1.3.7. These are exact Gets, not GetNext.
                sNext = Replace(sNextOid, ".5.1.2.", ".5.1.3.")
                pUser = sckSnmp.Request(sNext, False)
                If Not pUser Is Nothing Then
                    ' DDI is kept only when it differs from the escaped ShortName, and unlike
                    ' ShortName it is stored unescaped.
                    If pDevice.Value("ShortName") <> pUser.Value("snmpValue") Then
                        pDevice.Value("DDI") = pUser.Value("snmpValue")
                    End If
                End If

                sNext = Replace(sNextOid, ".5.1.2.", ".5.1.5.")
                pUser = sckSnmp.Request(sNext, False)
                If Not pUser Is Nothing Then
                    pDevice.Value("Name") = pUser.Value("snmpValue")
                End If


                pExtensions.Append(pDevice)

                ' Pauses 50 ms after each row before the next round of three requests.
                System.Threading.Thread.Sleep(50)

                lIndex += 1
            Next
        Next
        sckSnmp.Dispose()
        Return pDirectory

err_handler:
        DealError(Err.Description & " @ GetSnmpDirectory")
        Resume Next
    End Function

    ''' <summary>
    ''' Sends one SNMPv1 SetRequest that assigns an INTEGER to sOid, on a fresh socket that is
    ''' closed right after sending. No reply is awaited, so success is not reported.
    ''' </summary>
    Public Sub snmpSetData(ByVal sIp As String, ByVal sCommunity As String, ByVal sOid As String, ByVal iValue As Integer)
        On Error GoTo err_handler

        Dim lPos As Integer = 0
        Dim sToSend As String = ""
        Dim sckUdp As New UdpClient

        sckUdp.Connect(sIp, 161)

        sToSend = ""
        sOid = Trim(Replace(sOid, ".", " "))
        Do While Len(sOid) > 0

            lPos = Val(Left$(sOid, InStr(sOid & " ", " ") - 1))

            ' Arcs of 128 and up become two bytes, for example 231 gives 129 then 103, the same
            ' encoding RequestPdu uses.
            If lPos >= 128 Then
                sToSend = sToSend & ChrW(128 + Int(lPos / 128))
                sToSend = sToSend & ChrW(lPos Mod 128)
            Else
                sToSend = sToSend & ChrW(lPos)
            End If

            sOid = Mid(sOid, InStr(sOid & " ", " ") + 1)
        Loop

        sToSend = Pack(6, sToSend)
        ' The value has one content character, so iValue must lie in 0 to 255 for GetBytes to
        ' store it.
        sToSend = sToSend & Pack(2, ChrW(iValue))
        sToSend = Pack(48, sToSend)

        sToSend = Pack(48, sToSend)
        ' Error status and error index are zero, and the request id prepended next has no content
        ' bytes.
        sToSend = Pack(2, Chr(0)) & Pack(2, Chr(0)) & sToSend
        sToSend = Pack(2, "") & sToSend

        ' SnmpSetRequest-PDU = 163
        sToSend = Pack(163, sToSend)
        ' The community is an OCTET STRING (tag 4), and the INTEGER 0 before it is the SNMPv1
        ' version.
        sToSend = Pack(4, sCommunity) & sToSend
        sToSend = Pack(2, Chr(0)) & sToSend
        sToSend = Pack(48, sToSend)

        Dim b() As Byte = GetBytes(sToSend)

        sckUdp.Send(b, b.Length)

        sckUdp.Close()

        sckUdp = Nothing

        Exit Sub
err_handler:
        DealError(Err.Description & " @ snmpSetData")
        Resume Next
    End Sub

    ''' <summary>
    ''' SnmpQuery shares this method: one byte per character code, and an empty string gives a
    ''' zero-length array.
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

    ''' <summary>
    ''' SnmpQuery shares this type-length-value writer. The length is one character, the BER short
    ''' form.
    ''' </summary>
    Public Function Pack(ByVal iType As Integer, ByVal sText As String)
        On Error GoTo err_handler

        Return ChrW(iType) & ChrW(Len(sText)) & sText

err_handler:
        DealError(Err.Description & " @ SnmpQuery.Pack")
        Resume Next
    End Function

End Module

''' <summary>
''' Each directory read uses one instance. m_Bytes and the event are shared between Request and the
''' thread-pool callback, so only one request may be outstanding at a time.
''' </summary>
Class SnmpQuery
    Implements IDisposable

    Private sckUdp As New UdpClient
    Private mrUdp As New System.Threading.ManualResetEvent(False)
    Private m_Bytes() As Byte
    Private m_Quit As Boolean = False
    ''' <summary>
    ''' Used both in outgoing messages and as the parser argument for replies.
    ''' </summary>
    Private m_Community As String

    ''' <summary>
    ''' Receiving starts before Connect so a reply cannot arrive unobserved. Connect fixes the agent
    ''' as the default destination for Send.
    ''' </summary>
    Public Sub New(ByVal sIp As String, ByVal iPort As Integer, ByVal sCommunity As String)
        On Error GoTo err_handler
        m_Community = sCommunity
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
        ' Set before Close so the callback raised by closing returns without calling EndReceive or
        ' re-arming.
        m_Quit = True
        sckUdp.Close()
        Exit Sub
err_handler:
        DealError(Err.Description & " @ SnmpQuery.Dispose")
        Resume Next
    End Sub

    ''' <summary>
    ''' bNext selects GetNext (A1) instead of Get (A0). Returns Nothing when no datagram arrives
    ''' within 4000 ms of the send.
    ''' </summary>
    Public Function Request(ByVal sOid As String, ByVal bNext As Boolean) As UCClient.dbPacket
        On Error GoTo err_handler

        m_Bytes = New Byte(0) {}
        ' Send Snmp query
        Dim rbytes As Byte() = Snmp.GetBytes(RequestPdu(sOid, bNext))
        ' Reset before sending so an earlier signal cannot end this wait. The next datagram to
        ' arrive is taken as the answer.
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
        Dim i As Integer
        Dim pResponse As New UCClient.dbPacket("Snmp")
        Dim sTemp As New StringBuilder
        Dim sSnmp As String
        Dim sValue As String
        Dim sChr As String

        ' Byte 0 is skipped here and Mid(..., 3) drops two more characters before parsing.
        For i = 1 To Bytes.Length - 1
            sTemp.Append(ChrW(Bytes(i)))
        Next
        Csta.ParseAsn(Mid(sTemp.ToString, 3), "snmp", 0, m_Community, pResponse)

        ' snmpDefinition is read as space-separated hex bytes and rebuilt as dotted decimal.
        sSnmp = pResponse.Value("snmpDefinition")
        sValue = ""
        Do While Len(sSnmp) > 0
            sChr = Left$(sSnmp, InStr(sSnmp & " ", " ") - 1)
            sSnmp = Mid(sSnmp, InStr(sSnmp & " ", " ") + 1)
            i = Val("&h" & sChr)
            ' A lead byte of 129 or more is joined with the next byte: its low four bits times 128
            ' plus that byte, so 81 67 gives 1 * 128 + 103 = 231. Only four bits count, so a
            ' two-byte arc reaches at most 15 * 128 + 127 = 2047.
            If i >= 129 Then
                sChr = Left$(sSnmp, InStr(sSnmp & " ", " ") - 1)
                sSnmp = Mid(sSnmp, InStr(sSnmp & " ", " ") + 1)
                i = Val("&h" & sChr) + (i And &HF) * 128
            End If
            sValue = sValue & "." & i
        Loop
        ' Mid drops the leading dot.
        pResponse.Value("snmpDefinition") = Mid(sValue, 2)

        Return pResponse
err_handler:
        DealError(Err.Description & " @ SnmpQuery.ProcessResponse")
        Resume Next
    End Function

    ''' <summary>
    ''' Stores each datagram, signals Request and re-arms the receive until Dispose sets m_Quit.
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
    ''' Builds the message inside out: the OID (tag 6) with a NULL value (tag 5), then the varbind
    ''' and varbind-list SEQUENCEs (48). Next come a zero-length request id and zero error status
    ''' and index INTEGERs (2), then the PDU tag, the community OCTET STRING (4), version 0 and the
    ''' outer SEQUENCE.
    ''' </summary>
    Public Function RequestPdu(ByVal t As String, ByVal bNext As Boolean) As String
        On Error GoTo err_handler

        Dim iValue As Integer

        Dim sRequest As String = ""
        t = Trim(Replace(t, ".", " "))
        Do While Len(t) > 0

            iValue = Val(Left(t, InStr(t & " ", " ") - 1))

            ' For 231 this writes 128 + 1 = 129, then 231 Mod 128 = 103.
            If iValue >= 128 Then
                sRequest = sRequest & ChrW(128 + Int(iValue / 128))
                sRequest = sRequest & ChrW(iValue Mod 128)
            Else
                sRequest = sRequest & ChrW(iValue)
            End If

            t = Mid(t, InStr(t & " ", " ") + 1)
        Loop

        sRequest = Snmp.Pack(6, sRequest)

        sRequest = sRequest & Snmp.Pack(5, "")
        sRequest = Snmp.Pack(48, sRequest)
        sRequest = Snmp.Pack(48, sRequest)
        sRequest = Snmp.Pack(2, Chr(0)) & Snmp.Pack(2, Chr(0)) & sRequest
        sRequest = Snmp.Pack(2, "") & sRequest
        sRequest = Snmp.Pack(IIf(bNext, &HA1, &HA0), sRequest)
        sRequest = Snmp.Pack(4, m_Community) & sRequest
        sRequest = Snmp.Pack(2, Chr(0)) & sRequest
        sRequest = Snmp.Pack(48, sRequest)
        Return sRequest
err_handler:
        DealError(Err.Description & " @ SnmpQuery.RequestPdu")
        Resume Next
    End Function

End Class
