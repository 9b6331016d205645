Imports System.Security.Cryptography
Imports System.Text
Imports UCClient.Interfaces
Imports UCClient.dbPacket
Imports System.Net
Imports System.Net.Sockets

Partial Public Class Equipment
    Implements IEquipment

    ''' <summary>
    ''' Holds one outstanding nonce per endpoint (address and port as text). SendNotAuth adds it, a
    ''' successful REGISTER removes it, and every access is under SyncLock.
    ''' </summary>
    Private m_Nonces As New Dictionary(Of String, String)

#Region "Csta Protocol"
    ''' <summary>
    ''' Dispatches one received message on its Command. Devices are found by endpoint, and each
    ''' reply goes back to the same endpoint.
    ''' </summary>
    Public Sub ProcessCsta(ByVal ep As IPEndPoint, ByVal xHeader As UCClient.dbPacket, ByVal xPacket As UCClient.dbPacket)
        On Error GoTo vbError

        Select Case UCase(xHeader.Value("Command"))
            Case "REGISTER"

                ' With an empty m_Password, REGISTER is answered OK with no challenge.
                If Len(m_Password) > 0 Then

                    If Len(xHeader.Value("Authorization")) = 0 Then
                        SendNotAuth(ep, xHeader)
                        Exit Sub
                    End If

                    ' Strips every double quote and, case-insensitively, the "digest " scheme,
                    ' then hands the rest to a dbPacket to read username, uri, nonce and response.
                    Dim sAuth As String = Replace(Replace(xHeader.Value("Authorization"), Chr(34), ""), "digest ", "", , , vbTextCompare)

                    Dim xDigest As New UCClient.dbPacket("Auth", sAuth)

                    Dim sUsername As String = xDigest.Value("username")
                    Dim sUri As String = xDigest.Value("uri")
                    Dim sNonce As String = xDigest.Value("nonce")
                    Dim sResponse As String = xDigest.Value("response")

                    Dim sStep1, sStep2, sStep3 As String
                    ' Uses the same realm that SendNotAuth sends. The expected response is the MD5
                    ' of the first hash, the nonce and the second hash joined by colons.
                    sStep1 = HashString(String.Format("{0}:{1}:{2}", sUsername, "uaCSTAserver", m_Password))
                    sStep2 = HashString(String.Format("{0}:{1}", "REGISTER", sUri))
                    sStep3 = HashString(String.Format("{0}:{1}:{2}", sStep1, sNonce, sStep2))

                    Dim sIssued As String = Nothing
                    SyncLock m_Nonces
                        m_Nonces.TryGetValue(ep.ToString, sIssued)
                    End SyncLock

                    ' The REGISTER is accepted only if a nonce was issued to this endpoint, the
                    ' client echoes it, and the hashes agree. The nonce is then dropped, so a
                    ' later REGISTER with it gets a fresh challenge.
                    If sIssued IsNot Nothing AndAlso sNonce = sIssued AndAlso sResponse = sStep3 Then
                        SyncLock m_Nonces
                            m_Nonces.Remove(ep.ToString)
                        End SyncLock
                        SendOK(ep, xHeader)
                    Else
                        ' On a mismatch the nonce stays stored, so the new 401 repeats it.
                        SendNotAuth(ep, xHeader)
                        Exit Sub
                    End If

                Else
                    SendOK(ep, xHeader)
                End If


                Dim i As Int32
                Dim iAt As Int32
                ' m_Devices is scanned from index 1, so slot 0 is never used. iAt remembers the
                ' first empty slot, and an endpoint already known is re-registered with False.
                For i = 1 To UBound(m_Devices)
                    If m_Devices(i) Is Nothing Then
                        If iAt = 0 Then iAt = i
                    Else
                        If m_Devices(i).EndPoint.ToString = ep.ToString Then
                            m_Devices(i).Register(xHeader, xPacket, False)
                            Exit Sub
                        End If
                    End If
                Next i
                ' If no slot was free, the loop leaves i at UBound + 1, so the array grows by one.
                ' Example: UBound 3 with all slots used gives i = 4, and the device goes in slot
                ' 4.
                If iAt = 0 Then
                    ReDim Preserve m_Devices(i)
                    iAt = i
                End If

                m_Devices(iAt) = New uaCstaDevice
                m_Devices(iAt).EndPoint = ep
                ' A new device is registered with True, after its endpoint is set.
                m_Devices(iAt).Register(xHeader, xPacket, True)
                Exit Sub

            ' OK is sent whether or not the endpoint is known. Contact is taken only while the
            ' device has none.
            Case "INFO" ' Phone sending a Message - Most probably from Logging on from UC Client
                Dim p As uaCstaDevice = GetCstaDevice(ep)
                If p IsNot Nothing Then
                    If Len(p.Contact) = 0 Then
                        p.Contact = xHeader.Value("Contact")
                    End If
                    SendOK(ep, xHeader)
                    p.ProcessEvent(xPacket)
                Else
                    SendOK(ep, xHeader)
                End If
                Exit Sub

            Case "BYE"
                Dim p As uaCstaDevice = GetCstaDevice(ep)
                ' OK is sent before the device, if any, handles the BYE.
                SendOK(ep, xHeader)
                If p IsNot Nothing Then
                    p.ProcessBye(xHeader)
                End If

            Case "SUBSCRIBE"                                'inform the endpoint that we're not implementing the command (otherwise it tries to subscribe every second)
                SendNotImpl(ep, xHeader)

            Case "SIP/2.0" ' Various responses and/or errors

                Dim p As uaCstaDevice = GetCstaDevice(ep)
                If p IsNot Nothing Then
                    Dim sResult As String
                    ' Example: "SIP/2.0 403 Forbidden" becomes "403 Forbidden" and then "403". The
                    ' appended space lets InStr find a space even when there is none.
                    sResult = xHeader.Value("CommandFull")
                    'sResult = SIP/2.0 403 Forbidden    - delete whatever is not Error Code
                    sResult = Trim(Mid(sResult, InStr(sResult & " ", " ") + 1))     'remove the "SIP/2.0"
                    sResult = Left(sResult, InStr(sResult & " ", " ") - 1)          'remove the "Forbidden"
                    ' 1xx is ignored, 2xx is acknowledged, and any other code goes through the
                    ' Select below.
                    If Left(sResult, 1) = "1" Then
                        'at this stage a more complex system would note the resolution
                    ElseIf Left(sResult, 1) = "2" Then
                        p.SendAck(xHeader)  'acknowlidge the positive response 
                    Else
                        Dim bokHangup As Boolean
                        Select Case sResult
                            Case "400"
                                'here it might be worth noting as the switch has done something wrong
                            Case "404"
                            Case "481"
                                bokHangup = True
                            Case "486"
                                ' A 486 hangs up only when the previous response was also 486;
                                ' LastWasBad is set after this block.
                                bokHangup = p.LastWasBad
                            Case "489"
                                bokHangup = True
                            Case "500"
                                ' The sequence number jumps by 100 and WaitCseq follows it. A
                                ' hangup happens only when Brand equals that constant.
                                p.Cseq += 100
                                p.WaitCseq = p.Cseq
                                bokHangup = p.Brand = BrandPanasonic
                            Case "501"
                            Case "505"
                            Case Else
                                Dim iDebug As Int16 = 1
                        End Select

                        ' Any response outside 1xx and 2xx is acknowledged when To holds more than
                        ' two characters.
                        If Len(p.To) > 2 Then
                            p.SendAck(xHeader)
                        End If

                        If bokHangup Then
                            bokHangup = bokHangup
                            ' A BYE is sent only if the failed request was not itself a BYE. It
                            ' uses the response's To, or keeps the current one if there is none;
                            ' To is cleared afterwards.
                            If InStr(xHeader.Value("Cseq"), "Bye", vbTextCompare) = 0 Then
                                p.To = xHeader.Value("To", p.To)
                                If Len(p.To) > 2 Then
                                    p.SendCsta("BYE", "", "") 'try sending an ending just in case
                                End If
                            End If
                            p.ProcessBye(xHeader)
                            p.To = ""
                        End If
                    End If
                    ' Set after every response, including 1xx and 2xx, so only back-to-back 486s
                    ' count as repeated.
                    p.LastWasBad = sResult = "486"
                    p.ProcessResponse(ep, xHeader, xPacket)
                End If

            Case Else
                ep = ep
        End Select
        Exit Sub
vbError:
        DealError(Err.Description & "  @  ProcessCsta")
        Resume Next
    End Sub
    ''' <summary>
    ''' MD5 of the UTF-8 bytes as lowercase hex, two digits per byte, so always 32 characters on
    ''' success.
    ''' </summary>
    Private Shared Function HashString(ByVal str As String) As String
        On Error GoTo vbError
        With New StringBuilder
            Using MD5CryptoServiceProvider As MD5 = MD5.Create()
                For Each b As Byte In MD5CryptoServiceProvider.ComputeHash(Encoding.UTF8.GetBytes(str))
                    .Append(b.ToString("x2"))
                Next
            End Using
            Return .ToString()
        End With

        Exit Function
vbError:
        DealError(Err.Description & "  @  HashString")
        Resume Next
    End Function

    ''' <summary>
    ''' Echoes the request's Via, From, To, Call-ID, CSeq and Contact. The empty line closes the
    ''' header block.
    ''' </summary>
    Public Sub SendOK(ByVal ep As IPEndPoint, ByVal xHeader As UCClient.dbPacket)
        On Error GoTo vbError
        Dim sb As New Text.StringBuilder
        sb.AppendLine("SIP/2.0 200 OK")
        sb.AppendLine("Via: " & xHeader.Value("Via"))
        sb.AppendLine("From: " & xHeader.Value("From"))
        sb.AppendLine("To: " & xHeader.Value("To"))
        sb.AppendLine("Call-ID: " & xHeader.Value("Call-ID"))
        sb.AppendLine("CSeq: " & xHeader.Value("Cseq"))
        sb.AppendLine("Contact: " & xHeader.Value("Contact"))
        sb.AppendLine("Expires: 60")
        sb.AppendLine("Content-Length: 0")
        sb.AppendLine("")
        Send(ep, sb.ToString)

        Exit Sub
vbError:
        DealError(Err.Description & "  @  SendOK")
        Resume Next
    End Sub

    ''' <summary>
    ''' The same echoed header as SendOK, with status 501.
    ''' </summary>
    Public Sub SendNotImpl(ByVal ep As IPEndPoint, ByVal xHeader As UCClient.dbPacket)
        On Error GoTo vbError
        Dim sb As New Text.StringBuilder
        sb.AppendLine("SIP/2.0 501 Not Implemented")
        sb.AppendLine("Via: " & xHeader.Value("Via"))
        sb.AppendLine("From: " & xHeader.Value("From"))
        sb.AppendLine("To: " & xHeader.Value("To"))
        sb.AppendLine("Call-ID: " & xHeader.Value("Call-ID"))
        sb.AppendLine("CSeq: " & xHeader.Value("Cseq"))
        sb.AppendLine("Contact: " & xHeader.Value("Contact"))
        sb.AppendLine("Expires: 60")
        sb.AppendLine("Content-Length: 0")
        sb.AppendLine("")
        Send(ep, sb.ToString)

        Exit Sub
vbError:
        DealError(Err.Description & "  @  SendNotImpl")
        Resume Next
    End Sub

    Public Sub SendNotAuth(ByVal ep As IPEndPoint, ByVal xHeader As UCClient.dbPacket)
        On Error GoTo vbError
        Dim sb As New Text.StringBuilder
        Dim sNewNonce As String = Nothing
        SyncLock m_Nonces
            ' A nonce is created only when this endpoint has none, so repeated challenges carry
            ' the same nonce until a REGISTER succeeds. The opaque value is a new GUID each time.
            If Not m_Nonces.TryGetValue(ep.ToString, sNewNonce) Then sNewNonce = GetGuid(True) : m_Nonces(ep.ToString) = sNewNonce
        End SyncLock
        sb.AppendLine("SIP/2.0 401 NotAuthorized")
        sb.AppendLine("Via: " & xHeader.Value("Via"))
        sb.AppendLine("From: " & xHeader.Value("From"))
        sb.AppendLine("To: " & xHeader.Value("To"))
        sb.AppendLine("Call-ID: " & xHeader.Value("Call-ID"))
        sb.AppendLine("CSeq: " & xHeader.Value("Cseq"))
        sb.AppendLine("Contact: " & xHeader.Value("Contact"))
        sb.AppendLine("WWW-Authenticate: digest realm=" & Chr(34) & "uaCSTAserver" & Chr(34) & ", nonce=" & Chr(34) & sNewNonce & Chr(34) & ", opaque=" & Chr(34) & GetGuid(True) & Chr(34) & ", algorithm=md5")
        sb.AppendLine("Content-Length: 0")
        sb.AppendLine("")
        Send(ep, sb.ToString)

        Exit Sub
vbError:
        DealError(Err.Description & "  @  SendOK")
        Resume Next
    End Sub

    ''' <summary>
    ''' sHead must already end in a line break, because Content-Length is appended directly. The
    ''' length counts UTF-8 bytes, so "é" counts as 2.
    ''' </summary>
    Friend Overloads Sub Send(ByVal ep As IPEndPoint, ByVal sHead As String, ByVal sData As String)
        On Error GoTo vbError
        ' Only a debug level above 3 logs the send.
        If gEquipment.m_Debug > 3 Then
            DiagnosticsOutputDev(ep, "Send" & vbTab & "Ep:" & ep.ToString & vbTab & sData)
        End If
        Send(ep, sHead & "Content-Length: " & Encoding.UTF8.GetByteCount(sData) & Chr(13) & Chr(10) & Chr(13) & Chr(10) & sData)
        Exit Sub
vbError:
        DealError(Err.Description & "  @  Send")
        Resume Next
    End Sub
    Friend Overloads Sub Send(ByVal ep As IPEndPoint, ByVal sData As String)
        On Error GoTo vbError

        If gEquipment.m_Debug > 3 Then
            DiagnosticsOutputDev(ep, "Send" & vbTab & sData)
        End If

        Dim bData() As Byte = Encoding.UTF8.GetBytes(sData)

        ' A CstaEndpoint sends through its own Send. Any other endpoint goes out as a UDP datagram
        ' through m_UDP.
        If TypeOf ep Is CstaEndpoint Then
            CType(ep, CstaEndpoint).Send(bData)
        Else
            gEquipment.m_UDP.Send(bData, bData.Length, ep)
        End If

        Exit Sub
vbError:
        DealError(Err.Description & "  @  Send")
        Resume Next
    End Sub

    ''' <summary>
    ''' Matches FullDeviceId over each device's lines, skipping inactive lines unless
    ''' bIncludeInactive is set. With no match the function returns Nothing.
    ''' </summary>
    Public Function GetCstaDevice(ByVal sDeviceId As String, Optional ByVal bIncludeInactive As Boolean = False) As uaCstaDevice
        On Error GoTo vbError
        Dim i As Int32
        For i = 1 To UBound(m_Devices)
            If m_Devices(i) Is Nothing Then Continue For
            For Each l In m_Devices(i).Lines
                If Not bIncludeInactive And Not l.Active Then Continue For
                If l.FullDeviceId = sDeviceId Then
                    Return m_Devices(i)
                End If
            Next l
        Next i
        Exit Function
vbError:
        DealError(Err.Description & "  @  GetCstaDevice")
        Resume Next
    End Function
    ''' <summary>
    ''' ToString is compared, so both address and port must match. With no match the function
    ''' returns Nothing.
    ''' </summary>
    Public Function GetCstaDevice(ByVal ep As IPEndPoint) As uaCstaDevice
        On Error GoTo vbError
        Dim i As Int32
        For i = 1 To UBound(m_Devices)
            If m_Devices(i) Is Nothing Then Continue For
            If m_Devices(i).EndPoint.ToString = ep.ToString Then
                Return m_Devices(i)
            End If
        Next i

        Exit Function
vbError:
        DealError(Err.Description & "  @  GetCstaDevice")
        Resume Next
    End Function
#End Region

    Partial Public Class uaCstaDevice

        Public EndPoint As IPEndPoint = Nothing
        Public Destination As String = ""
        Public Server As String = ""
        Public Name As String = ""
        Public [To] As String = ""
        ''' <summary>
        ''' Both the request counter and WaitCseq start at 1. A 500 response moves both up by 100.
        ''' </summary>
        Public Cseq As Int32 = 1
        Public WaitCseq As Int32 = 1
        Public Dead As Boolean = False
        Public MultiLine As Boolean = False
        Public Lines As New List(Of uaCstaLine)
        ''' <summary>
        ''' Read and set by ProcessCsta to tell a repeated 486 from a first one.
        ''' </summary>
        Public LastWasBad As Boolean = False

        Public Contact As String = "", Brand As String = ""

        ''' <summary>
        ''' Each device instance gets its own Tag and ThisCallId from GetGuid when it is created.
        ''' </summary>
        Private Tag As String = GetGuid(False)
        Private Model As String = ""
        Private MAC As String = ""
        Private Tenant As String = ""
        Private Registration As New UCClient.dbPacket
        Private LastRegistered As DateTime = Now
        Private ThisCallId As String = GetGuid(True)
        Private ThatCallId As String = ""
        ''' <summary>
        ''' Commands queued for this device, alongside the Monitor and Snapshot wait flags and their
        ''' pending values.
        ''' </summary>
        Private qSendCmds As New Queue(Of uaSendCmd)
        Private MonitorWait As Boolean = False
        Private MonitorTodo As String = ""
        Private SnapshotWait As Boolean = False
        Private SnapshotTodo As String = ""
    End Class

End Class
