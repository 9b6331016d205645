' Queries one value over SNMP v1 with the community "public". The constructor binds a UDP socket
' and starts an asynchronous receive loop. Request builds a GET message with RequestPdu, Pack and
' GetBytes, sends it, and waits up to four seconds. The receive callback stores each datagram in
' m_Bytes and signals mrUdp. ProcessResponse then extracts an integer or string from the stored
' bytes.
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Class SnmpQuery
    Implements IDisposable
    Private sckUdp As New UdpClient()
    ''' <summary>
    ''' Set by the receive callback and reset by Request just before each send.
    ''' </summary>
    Private mrUdp As New ManualResetEvent(initialState:=False)
    ''' <summary>
    ''' Written on the receive thread and read by Request once mrUdp is signalled.
    ''' </summary>
    Private m_Bytes As Byte()
    Private m_Quit As Boolean = False
    Public Sub New(ByVal sIp As String, ByVal iPort As Integer)
        On Error GoTo err_

        ' Port 0 lets the system pick a free local port. The socket must be bound before
        ' BeginReceive is called.
        sckUdp.Client.Bind(New IPEndPoint(IPAddress.Any, 0))
        sckUdp.BeginReceive(New AsyncCallback(AddressOf sckRec_DataReceived), sckUdp)
        ' Connect fixes the remote endpoint, so Send needs no address.
        sckUdp.Connect(sIp, iPort)
        Exit Sub

err_:
        DealError(Err.Description & " @ SnmpQuery.New")
        Resume Next
    End Sub

    Public Sub Dispose() Implements System.IDisposable.Dispose
        On Error GoTo err_

        m_Quit = True
        sckUdp.Close()
        Exit Sub

err_:
        DealError(Err.Description & " @ SnmpQuery.Dispose")
        Resume Next
    End Sub

    Public Function Request(ByVal sOid As String) As String
        On Error GoTo err_

        m_Bytes = New Byte(0) {}
        Dim bBuffer As Byte() = GetBytes(RequestPdu(sOid))

        ' Resetting before the send keeps an earlier datagram's signal from ending this wait.
        mrUdp.Reset()
        sckUdp.Send(bBuffer, bBuffer.Length)

        If (mrUdp.WaitOne(4000, False)) Then
            Return ProcessResponse(m_Bytes)
        End If
        ' A timeout returns Nothing, while a reply that cannot be parsed returns "".
        Return Nothing

        Exit Function
err_:
        DealError(Err.Description & " @ SnmpQuery.Request")
        Resume Next
    End Function

    Public Function ProcessResponse(ByVal Bytes As Byte()) As String
        On Error GoTo err_

        Dim sResult As String = ""
        Dim bGetString As Boolean = False

        ' The scan starts at index 1, so byte 0 is never tested or collected.
        For i As Integer = 1 To Bytes.Length - 1
            If (i <= (Bytes.Length - 6) AndAlso _
                Bytes(i) = 1 AndAlso Bytes(i + 1) = 1 AndAlso Bytes(i + 2) = 1 AndAlso Bytes(i + 3) = 1 AndAlso Bytes(i + 4) = 1) Then  'O ID

                If (i + 8 < Bytes.Length AndAlso Bytes(i + 8) >= 128) Then i += 1 ' a row of 128 or more takes two bytes
                ' A byte of 2 is the BER INTEGER tag. The value is read big-endian, so the
                ' length-2 bytes 1 and 44 give 1*256+44 = 300.
                If (i + 10 < Bytes.Length AndAlso Bytes(i + 9) = 2) Then
                    Dim iLen As Integer = CInt(Bytes(i + 10))
                    If (i + 10 + iLen >= Bytes.Length) Then
                        Return ""
                    End If
                    Dim iRes As Integer = 0
                    For i1 As Integer = 1 To iLen
                        iRes *= 256
                        iRes += CInt(Bytes(i + 10 + i1))
                    Next
                    Return CStr(iRes)
                End If

                ' Otherwise the cursor moves past the matched header, and every byte from there to
                ' the end is appended as a character.
                i += 11

                If (i >= Bytes.Length) Then
                    Return ""
                Else
                    bGetString = True
                End If
            End If

            If bGetString Then
                sResult &= ChrW(Bytes(i))
            End If
        Next
        Return sResult

        Exit Function
err_:
        DealError(Err.Description & " @ SnmpQuery.ProcessResponse")
        Resume Next
    End Function

    Public Sub sckRec_DataReceived(ByVal ar As IAsyncResult)
        On Error GoTo err_

        Dim u As UdpClient = DirectCast(ar.AsyncState, UdpClient)

        ' After Dispose the callback stops and does not re-arm the receive.
        If m_Quit Then Exit Sub
        If u.Client Is Nothing Then Exit Sub

        m_Bytes = u.EndReceive(ar, CType(u.Client.LocalEndPoint, IPEndPoint))

        mrUdp.Set()
        ' Re-arming here keeps one receive pending for the next reply.
        u.BeginReceive(New AsyncCallback(AddressOf sckRec_DataReceived), u)

        Exit Sub
err_:
        DealError(Err.Description & " @ SnmpQuery.sckRec_DataReceived")
        Resume Next
    End Sub

    Public Function RequestPdu(ByVal t As String) As String
        On Error GoTo err_

        Dim sString As String = ""
        Dim bData As Integer
        t = Trim(Replace(t, ".", " "))
        While Len(t) > 0
            ' After the dots become spaces, each number up to the next space is converted. For
            ' 200, ChrW(128+1) and ChrW(72) are written, because Int(200/128)=1 and 200 Mod
            ' 128=72.
            bData = CInt(Val(Left(t, InStr(t & " ", " ") - 1)))
            If bData >= 128 Then
                sString &= ChrW(128 + Int(bData / 128))
                sString &= ChrW(bData Mod 128)
            Else
                sString &= ChrW(bData)
            End If
            t = Mid(t, InStr(t & " ", " ") + 1)
        End While
        sString = Pack(6, sString)     ' Oid
        sString &= Pack(5, "")          ' Null (value none)
        sString = Pack(48, sString)
        sString = Pack(48, sString)
        ' The requests are nested inside out, so each Pack wraps everything built so far.
        sString = Pack(2, ChrW(0)) & Pack(2, ChrW(0)) & sString   ' Error code + Errorindex
        sString = Pack(2, ChrW(0)) & sString   ' Requestid 1
        sString = Pack(160, sString)
        sString = Pack(4, "public") & sString    ' Community
        sString = Pack(2, ChrW(0)) & sString   ' Version 1
        sString = Pack(48, sString)

        Return sString

        Exit Function
err_:
        DealError(Err.Description & " @ SnmpQuery.RequestPdu")
        Resume Next
    End Function

    Public Function Pack(ByVal iType As Integer, ByVal sText As String)
        On Error GoTo err_

        ' Produces tag, length, content; for example Pack(4,"public") gives characters 4, 6, then
        ' "public".
        Return ChrW(iType) & ChrW(Len(sText)) & sText

        Exit Function

err_:
        DealError(Err.Description & " @ SnmpQuery.Pack")
        Resume Next
    End Function

    Public Function GetBytes(ByVal sData As String) As Byte()
        On Error GoTo err_

        Dim bResult(Len(sData) - 1) As Byte
        For i As Integer = 1 To Len(sData)
            ' Each character becomes exactly one byte, taken from its character code.
            bResult(i - 1) = CByte(AscW(Mid(sData, i, 1)))
        Next
        Return bResult

        Exit Function
err_:
        DealError(Err.Description & " @ SnmpQuery.GetBytes")
        Resume Next
    End Function

End Class
