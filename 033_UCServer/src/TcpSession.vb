Imports System.Net.Sockets
Imports System.Security.Cryptography.X509Certificates
Imports System.Web
Imports System.Xml
Imports System.Text
Imports System.IO
Imports System.IO.Compression
Imports System.Net.Security
Imports System.Security.Principal

Public Class TcpSession
    ''' <summary>
    ''' Each Socket call in this class checks for Nothing first, because the receive and close paths
    ''' set this field to Nothing once the peer has gone.
    ''' </summary>
    Friend m_Socket As Socket = Nothing
    Friend m_TLS As SslStream = Nothing
    Friend m_CloudSocket As OnlineServices.CloudSocket = Nothing
    ''' <summary>
    ''' Chooses the transport that Send uses: "NONE" drops all output, "WSPACKET" and "WSSPACKET"
    ''' wrap text in WebSocket frames, and "TLS" and "WSS" write UTF-8 to m_TLS.
    ''' </summary>
    Friend m_ConnReqId As String = ""
    Friend m_Tag As String = ""
    Friend m_Type As ClientSessionType = ClientSessionType.Packet
    ''' <summary>
    ''' The async reads fill this buffer and then the data is parsed, so a new read is started only
    ''' after the previous chunk has been processed.
    ''' </summary>
    Friend m_ByteBlock(8192) As Byte
    ''' <summary>
    ''' Holds WebSocket bytes that have not yet made a complete frame; m_ByteLength, not the array
    ''' length, tells how many bytes are valid.
    ''' </summary>
    Friend m_ByteBuffer(0) As Byte
    Friend m_ByteLength As Integer
    ''' <summary>
    ''' Index 0 is never payload: the frame scan and the compaction in DoReceiveData both work from
    ''' index 1.
    ''' </summary>
    Friend m_EnBuffer(0) As Byte
    ''' <summary>
    ''' Holds text left over from a read that ended inside an element, so the next read can finish
    ''' it.
    ''' </summary>
    Friend m_Buffer As String
    Friend m_Sequence As Integer
    Friend m_LastData As Date = Now
    Public BytesReceived As Int32
    Public Encrypted As Boolean = False
    Public SSL As Boolean = False

    ''' <summary>
    ''' Completes one BeginReceive, processes the data, then starts the next receive, which keeps
    ''' the read loop going for as long as the socket lives.
    ''' </summary>
    Friend Sub DoReceive(ar As IAsyncResult)
        On Error GoTo L_ERR

        Dim iLength As Integer

        If m_Socket Is Nothing Then Exit Sub

        If m_Socket.Connected Then
            On Error Resume Next
            ' If EndReceive fails, its error is ignored and iLength stays 0, so the failure is
            ' handled the same way as a normal remote close.
            iLength = m_Socket.EndReceive(ar)
            On Error GoTo L_ERR
        End If

        If iLength = 0 Then
            OnClose()
            m_Socket.Close()
            m_Socket = Nothing
            Exit Sub
        End If

        ' A WebSocket's switch to frames (TextCommands) holds this lock while it answers the handshake.
        SyncLock Me
            DoReceiveData(iLength)
        End SyncLock

        On Error Resume Next
        m_Socket.BeginReceive(m_ByteBlock, 0, 8192, 0, New AsyncCallback(AddressOf DoReceive), m_Socket)
        On Error GoTo L_ERR

        If m_Socket.Connected = False Then
            OnClose()
            m_Socket.Close(2)
            m_Socket = Nothing
        End If


L_EXIT:
        Exit Sub

L_ERR:
        ' Resume Next logs the error and then continues with the next statement, so one bad chunk
        ' does not stop the receive loop.
        DealError(Err.Description & "  @  TcpSession.DoReceive")
        Resume Next
    End Sub

    ''' <summary>
    ''' Sends one received chunk to the OnReceive overload that matches m_Type. For Packet sessions
    ''' it also keeps any partial frame or partial element so it can be completed by later reads.
    ''' For any m_Type other than Packet, Text or Binary, it only counts the bytes.
    ''' </summary>
    Public Sub DoReceiveData(iLength As Integer)
        On Error GoTo L_ERR

        Dim lLen As Long, iPos1 As Integer
        Dim dbPacket As dbPacket
        Dim sPart As String, s As String, sPacket As String
        Dim h As Integer, t As Integer

        Dim xmlDoc As XmlDocument = New XmlDocument
        xmlDoc.XmlResolver = Nothing

        BytesReceived += iLength
        ' The counter starts again at zero once it passes 99,999,999, so it never overflows Int32.
        If BytesReceived > 99999999 Then BytesReceived = 0

        If m_Type = ClientSessionType.Binary Then
            OnReceive(m_ByteBlock, iLength)
            Exit Sub
        End If

        If m_Type = ClientSessionType.Text Then
            s = System.Text.Encoding.UTF8.GetString(m_ByteBlock, 0, iLength)
            ' If the first 50 characters mention ISO-8859-1, such as in an XML declaration, the
            ' same bytes are decoded again as Latin-1.
            If InStr(Left$(s, 50), "ISO-8859-1", CompareMethod.Text) > 0 Then
                s = System.Text.Encoding.GetEncoding("ISO-8859-1").GetString(m_ByteBlock, 0, iLength)
            End If
            OnReceive(s)
            Exit Sub
        End If


        If m_Type = ClientSessionType.Packet Then

            If Encrypted Then
                lLen = m_EnBuffer.Length
                ReDim Preserve m_EnBuffer(lLen + iLength - 1)
                Array.Copy(m_ByteBlock, 0, m_EnBuffer, lLen, iLength)

                ' Looks for a run of four 2s, which marks a frame start, and then a run of four
                ' 3s, which marks its end, as written by EncryptData. When both are found, the
                ' frame is unpacked and scanning continues from just after the trailer.
                For iPos1 = 1 To m_EnBuffer.Length - 4
                    If m_EnBuffer(iPos1) = 2 AndAlso m_EnBuffer(iPos1 + 1) = 2 AndAlso m_EnBuffer(iPos1 + 2) = 2 AndAlso m_EnBuffer(iPos1 + 3) = 2 Then h = iPos1
                    If m_EnBuffer(iPos1) = 3 AndAlso m_EnBuffer(iPos1 + 1) = 3 AndAlso m_EnBuffer(iPos1 + 2) = 3 AndAlso m_EnBuffer(iPos1 + 3) = 3 Then t = iPos1
                    If h >= 1 AndAlso t >= 1 Then
                        dbPacket = StringToPacket(DecryptData(m_EnBuffer, h, t - h))
                        OnReceive(dbPacket)
                        If t + 4 >= m_EnBuffer.Length Then
                            ReDim m_EnBuffer(0)
                            Exit Sub
                        Else
                            h = t + 4 : t = 0
                        End If
                    End If
                Next

                Select Case h
                    ' h of 0 means no frame start has been found, so everything is kept until more
                    ' data arrives.
                    Case 0 : Exit Sub
                    Case -1 : ReDim m_EnBuffer(0) : Exit Sub
                End Select

                ' Moves the unfinished frame down to index 1. For example, with 20 bytes and h =
                ' 12, the 8 bytes from 12 onward are copied to index 1 and the array is cut to 9
                ' elements.
                If h > 1 Then
                    Array.Copy(m_EnBuffer, h, m_EnBuffer, 1, m_EnBuffer.Length - h)
                    ReDim Preserve m_EnBuffer(m_EnBuffer.Length - h)
                End If
                Exit Sub
            End If

            If m_Tag = "WSPACKET" Or m_Tag = "WSSPACKET" Then
                ' WebSocket frames are unwrapped first, so the XML scan below only ever sees
                ' payload text.
                sPart = m_Buffer & DecodeWS(m_ByteBlock, iLength)
            Else
                sPart = m_Buffer & System.Text.Encoding.UTF8.GetString(m_ByteBlock, 0, iLength)
            End If

            Do While Len(sPart) > 0
                ' Any text before "<Packet" is dropped. If the closing tag has not arrived yet,
                ' the loop exits and the rest is kept in m_Buffer.
                lLen = sPart.IndexOf("<Packet", StringComparison.CurrentCultureIgnoreCase)
                If lLen > -1 Then
                    sPart = sPart.Substring(lLen)
                    lLen = sPart.IndexOf("</Packet>", StringComparison.CurrentCultureIgnoreCase)
                    If lLen = -1 Then Exit Do
                    sPacket = sPart.Substring(0, lLen + 9)
                    ' Mid$ counts from 1, so lLen + 10 starts right after the nine-character
                    ' "</Packet>".
                    sPart = Mid$(sPart, lLen + 10)
                Else
                    If InStr(sPart, "?>") > 0 Then
                        ' Removes everything up to and including an XML declaration's "?>", so the
                        ' element after it can be read.
                        sPart = Mid$(sPart, InStr(sPart & "?>", "?>") + 2)
                    End If
                    If Left$(sPart & "x", 1) <> "<" Then Exit Do
                    ' Takes the element name, which ends at the first space or ">". For "<Ping
                    ' a='1'></Ping>", s becomes "Ping", lLen is 12, and sPacket is all 19
                    ' characters.
                    s = Mid$(sPart, 2, (sPart & " ").IndexOfAny({" "c, ">"c}) - 1)
                    lLen = sPart.IndexOf("</" & s & ">", StringComparison.CurrentCultureIgnoreCase)
                    If lLen = -1 Then Exit Do
                    sPacket = sPart.Substring(0, lLen + Len(s) + 3)
                    sPart = Mid$(sPart, lLen + Len(s) + 4)
                End If

                xmlDoc.PreserveWhitespace = False

                xmlDoc.LoadXml(sPacket)

                ' When no root element is found, the rest of the input is stored and the malformed
                ' text is passed to OnMalformed. Parsing then stops for this chunk.
                If xmlDoc.DocumentElement Is Nothing Then
                    m_Buffer = sPart
                    OnMalformed(sPacket)
                    Exit Sub
                Else
                    dbPacket = New dbPacket(xmlDoc.DocumentElement)
                End If

                OnReceive(dbPacket)
            Loop

            m_Buffer = sPart
            Exit Sub
        End If

L_EXIT:
        Exit Sub

L_ERR:
        DealError(Err.Description & "  @  TcpSession.DoReceiveData")
        Resume Next
    End Sub

    ''' <summary>
    ''' Returns False once the socket has been released, without touching it.
    ''' </summary>
    Public ReadOnly Property Connected
        Get
            If m_Socket Is Nothing Then
                Return False
            Else
                Return m_Socket.Connected
            End If
        End Get
    End Property

    ''' <summary>
    ''' Encrypted sessions send the compressed, marker-framed bytes from EncryptData through the
    ''' byte-array Send.
    ''' </summary>
    Public Sub Send(sData As String)
        On Error GoTo L_ERR

        If Encrypted Then
            Send(EncryptData(sData))
            Exit Sub
        End If

        Send(sData, False)

L_EXIT:
        Exit Sub

L_ERR:
        DealError(Err.Description & "  @  TcpSession.Send")
        Resume Next
    End Sub

    Public Sub Send(sData As String, bForceBinary As Boolean)
        On Error GoTo L_ERR

        Dim iErr As Integer
        Dim dBytes() As Byte

        ' The checks below are in priority order: m_Tag is checked first, then m_CloudSocket, then
        ' m_Type.
        If m_Tag = "NONE" Then
            Exit Sub
        End If

        If m_Tag = "WSPACKET" Then
            bForceBinary = True
            dBytes = EncodeWS(sData)
            m_Socket.Send(dBytes)
            Exit Sub
        End If

        If m_Tag = "WSSPACKET" Then
            bForceBinary = True
            dBytes = EncodeWS(sData)
            ' Locking the stream stops frames written from different threads from mixing their
            ' bytes on the TLS stream.
            SyncLock m_TLS
                m_TLS.Write(dBytes)
            End SyncLock
            Exit Sub
        End If

        If m_Tag = "TLS" Or m_Tag = "WSS" Then
            Dim d() As Byte = System.Text.Encoding.UTF8.GetBytes(sData)

            ' From here on, a write error jumps to L_TLSERR, which saves the error number; a
            ' non-zero iErr then closes the stream and raises OnClose.
            On Error GoTo L_TLSERR

            If m_TLS Is Nothing Then
                iErr = -1
            Else
                SyncLock m_TLS
                    m_TLS.Write(d, 0, d.Length)
                End SyncLock
            End If

            If iErr Then
                m_TLS.Close()
                m_TLS = Nothing
                OnClose()
            End If

            Exit Sub
        End If

        If m_CloudSocket IsNot Nothing Then
            m_CloudSocket.Send(sData)
            Exit Sub
        End If

        If m_Socket Is Nothing Then
            Exit Sub
        End If

        If m_Type = ClientSessionType.Binary Or bForceBinary Then
            Dim d(Len(sData) - 1) As Byte
            Dim i As Integer

            For i = 1 To Len(sData)
                ' Only the low 8 bits of each character are sent, so the string should hold one
                ' byte value from 0 to 255 per character.
                d(i - 1) = AscW(Mid$(sData, i, 1)) Mod 256
            Next
            m_Socket.Send(d)
            Exit Sub
        End If

        On Error Resume Next

        Dim tmpBuffer() As Byte
        tmpBuffer = System.Text.Encoding.UTF8.GetBytes(sData)

        If m_Socket.Connected Then
            ' A text protocol closes right after its last line (EXIT, 402): under Mono a queued BeginSend is dropped by
            ' that Close, so its lines leave at once.
            If m_Type = ClientSessionType.Text Then
                m_Socket.Send(tmpBuffer)
            Else
                ' tmpBuffer is a new array on each call, so a pending BeginSend never shares its
                ' buffer with a later send.
                m_Socket.BeginSend(tmpBuffer, 0, tmpBuffer.Length, SocketFlags.None, Nothing, Nothing)
            End If
        End If

L_EXIT:
        Exit Sub

L_TLSERR:
        iErr = Err.Number
        Resume Next

L_ERR:
        DealError(Err.Description & "  @  TcpSession.Send")
        Resume Next
    End Sub

    ''' <summary>
    ''' Builds an unmasked WebSocket text frame: 0x81 is FIN plus the text opcode. For example, "hi"
    ''' becomes 0x81, 0x02, 'h', 'i'. The whole frame is then turned into bytes one character at a
    ''' time.
    ''' </summary>
    Public Function EncodeWS(sData As String) As Byte()
        On Error GoTo L_ERR

        Dim lLen As Integer, [uShort] As UShort, [uInteger] As UInteger
        Dim b() As Byte, bLen() As Byte


        If sData.Length = System.Text.Encoding.UTF8.GetBytes(sData).Length Then
            For i As Integer = 160 To 255
                sData = sData.Replace(ChrW(i), HttpUtility.HtmlEncode(ChrW(i)))
            Next
        Else
            ' Goes through the UTF-16LE byte pairs. A character below 160 is kept as it is; any
            ' other character becomes a numeric entity "&#n;", so the low-byte conversion below
            ' does not lose it.
            Dim overrunBytes() As Byte = System.Text.Encoding.Unicode.GetBytes(sData)
            Dim x As String = ""
            Dim i As Long = 0
            Do While i < overrunBytes.Length
                If overrunBytes(i) < 160 And overrunBytes(i + 1) = 0 Then
                    x &= ChrW(overrunBytes(i))
                Else
                    x &= "&#" & AscW(System.Text.Encoding.Unicode.GetString({overrunBytes(i), overrunBytes(i + 1)})).ToString() & ";"
                End If
                i += 2
            Loop
            sData = x
        End If

        lLen = Len(sData)

        ' Longer payloads use the 127 length marker: an 8-byte big-endian length whose top four
        ' bytes are zero.
        If lLen > UInt16.MaxValue Then
            [uInteger] = lLen
            bLen = BitConverter.GetBytes([uInteger])
            Array.Reverse(bLen)
            sData = ChrW(&H81) & ChrW(&H7F) & ChrW(0) & ChrW(0) & ChrW(0) & ChrW(0) & ChrW(bLen(0)) & ChrW(bLen(1)) & ChrW(bLen(2)) & ChrW(bLen(3)) & sData
        ElseIf lLen > 125 Then
            [uShort] = lLen
            bLen = BitConverter.GetBytes([uShort])
            Array.Reverse(bLen)
            sData = ChrW(&H81) & ChrW(&H7E) & ChrW(BitConverter.ToInt16(bLen, 0)) & ChrW(lLen) & sData
        Else
            sData = ChrW(&H81) & ChrW(lLen) & sData
        End If

        ReDim b(Len(sData) - 1)
        For i As Integer = 1 To Len(sData)
            ' Only the low byte of each character survives, which is why characters of 160 and
            ' above were turned into entities first.
            b(i - 1) = AscW(Mid$(sData, i, 1)) Mod 256
        Next

        Return b

L_EXIT:
        Exit Function

L_ERR:
        DealError(Err.Description & "  @  TcpSession.EncodeWS")
        Resume Next
    End Function

    ''' <summary>
    ''' Does nothing while the socket is gone or disconnected. Sessions tagged "TLS" write to the
    ''' SslStream under the same lock used by the string Send.
    ''' </summary>
    Public Sub Send(Bytes() As Byte)
        On Error GoTo L_ERR

        If m_Socket Is Nothing Then Exit Sub

        If m_Socket.Connected Then
            If m_Tag = "TLS" Then
                SyncLock m_TLS
                    m_TLS.Write(Bytes)
                End SyncLock
            Else
                m_Socket.Send(Bytes)
                Exit Sub
            End If
        End If

L_EXIT:
        Exit Sub

L_ERR:
        DealError(Err.Description & "  @  TcpSession.Send2")
        Resume Next
    End Sub

    ''' <summary>
    ''' Adds the new bytes to m_ByteBuffer and returns "" until a whole frame is there, keeping the
    ''' partial bytes for the next call. Every complete frame now in the buffer is decoded, unmasked
    ''' and joined into one string.
    ''' </summary>
    Private Function DecodeWS(encodedData() As Byte, iLength As Integer) As String

        On Error GoTo L_ERR

        ReDim Preserve m_ByteBuffer(m_ByteLength + iLength - 1)
        Array.Copy(encodedData, 0, m_ByteBuffer, m_ByteLength, iLength)
        m_ByteLength += iLength

        If m_ByteLength <= 1 Then Return ""

        Dim datalength As Integer = m_ByteBuffer(1) And 127
        Dim indexFirstMask As Integer = 2
        Dim bIsMasked As Boolean = (m_ByteBuffer(1) And 128) <> 0
        Dim opcode As Integer = m_ByteBuffer(0) And 112
        Dim b As Integer = m_ByteBuffer(0) And 15
        Dim fin As Boolean = (m_ByteBuffer(0) And 128) <> 0


        Dim key() As Byte
        Dim bytes() As Byte

        ' A length of 126 means a 16-bit big-endian length in bytes 2 and 3, followed by a 4-byte
        ' mask key at 4 and the payload at 8.
        If datalength = 126 Then
            If m_ByteLength < 4 Then Return ""
            datalength = (m_ByteBuffer(2) * 256) + m_ByteBuffer(3)
            If datalength > UBound(m_ByteBuffer) - 7 Then Return ""
            key = Slice(m_ByteBuffer, 4, 4)
            bytes = Slice(m_ByteBuffer, 8, datalength)
        ElseIf datalength = 127 Then
            If m_ByteLength < 10 Then Return ""
            ' A length of 127 means an 8-byte length; only its low four bytes, 6 to 9, are read.
            ' The key is at 10 and the payload at 14.
            datalength = (CInt(m_ByteBuffer(6)) << 24) Or (CInt(m_ByteBuffer(7)) << 16) Or (CInt(m_ByteBuffer(8)) << 8) Or CInt(m_ByteBuffer(9))
            If datalength > m_ByteLength - 14 Then Return ""
            key = Slice(m_ByteBuffer, 10, 4)
            bytes = Slice(m_ByteBuffer, 14, datalength)
        Else
            If datalength > m_ByteLength - 6 Then Return ""
            key = Slice(m_ByteBuffer, 2, 4)
            bytes = Slice(m_ByteBuffer, 6, datalength)
        End If

        ' Bytes taken up by this frame: header plus mask key plus payload. For example, a 5-byte
        ' masked short frame uses 5 + 6 = 11 bytes.
        Dim iUsed As Integer = datalength + If((m_ByteBuffer(1) And 127) = 127, 14, If((m_ByteBuffer(1) And 127) = 126, 8, 6))
        m_ByteLength -= iUsed
        If m_ByteLength > 0 Then Array.Copy(m_ByteBuffer, iUsed, m_ByteBuffer, 0, m_ByteLength)

        Dim i As Integer = 0
        Dim sb As StringBuilder = New StringBuilder()
        If bIsMasked Then
            For i = 0 To bytes.Length - 1
                bytes(i) = bytes(i) Xor key(i Mod 4)
            Next
        End If
        sb.Append(System.Text.Encoding.UTF8.GetString(bytes))
        ' Any bytes left are already in the buffer, so the recursive call adds nothing new and
        ' decodes the next frame from what is left.
        If m_ByteLength > 0 Then sb.Append(DecodeWS(encodedData, 0))

        Return sb.ToString()

L_EXIT:
        Exit Function

L_ERR:
        DealError(Err.Description & "  @  TcpSession.DecodeWS")
        Resume Next
    End Function

    ''' <summary>
    ''' Copies Length bytes starting at startPos. A Length of 1, which is also the default, is taken
    ''' to mean the rest of the array.
    ''' </summary>
    Private Function Slice(data() As Byte, startPos As Integer, Optional Length As Integer = 1) As Byte()
        If Length = 1 Then Length = data.Length - startPos
        If Length > data.Length Then Length = data.Length
        Dim s(Length - 1) As Byte
        For i As Integer = 0 To Length - 1
            s(i) = data(startPos + i)
        Next
        Return s
    End Function


    ''' <summary>
    ''' Skips the four marker bytes, gunzips the frame body and decodes the result as UTF-16LE, the
    ''' reverse of EncryptData.
    ''' </summary>
    Public Function DecryptData(bSource() As Byte, iStartIndex As Integer, iLength As Integer) As String
        On Error GoTo L_ERR

        Dim unicodeWorker As New UnicodeEncoding()

        Dim b() As Byte, l As Integer
        Dim s As String

        Dim ms As New IO.MemoryStream(bSource, iStartIndex + 4, iLength - 8)
        Dim gZip As System.IO.Compression.GZipStream

        gZip = New System.IO.Compression.GZipStream(ms, System.IO.Compression.CompressionMode.Decompress)

        ReDim b(1000000)
        l = 0
        Do
            ' Once the 1,000,001-byte buffer is full, Read is asked for zero bytes and the loop
            ' ends, so any output past that size is not read.
            Dim n As Integer = gZip.Read(b, l, b.Length - l)
            If n <= 0 Then Exit Do
            l += n
        Loop
        ReDim Preserve b(l - 1)
        gZip.Close()
        ms.Close()

        s = unicodeWorker.GetString(b)
        gZip.Dispose() : ms.Dispose()

        Return s
L_EXIT:
        Exit Function

L_ERR:
        DealError(Err.Description & "  @  TcpSession.DecryptPacket")
        Resume Next
    End Function

    ''' <summary>
    ''' Gzip-compresses the UTF-16LE text and frames it with four bytes of 2 before it and four
    ''' bytes of 3 at the end, which are the markers DoReceiveData scans for.
    ''' </summary>
    Public Function EncryptData(sSource As String) As Byte()
        On Error GoTo L_ERR

        Dim unicodeWorker As New UnicodeEncoding()

        Dim b() As Byte
        Dim ms As New IO.MemoryStream()
        Dim gZip As System.IO.Compression.GZipStream

        ' leaveOpen is True, so disposing the GZipStream writes the gzip footer but keeps ms open
        ' for the read below.
        gZip = New System.IO.Compression.GZipStream(ms, System.IO.Compression.CompressionMode.Compress, True)
        b = unicodeWorker.GetBytes(sSource)
        gZip.Write(b, 0, b.Length)
        gZip.Dispose()

        ms.Position = 0
        ' ReDim to ms.Length + 8 gives ms.Length + 9 elements: four header bytes, the compressed
        ' data and the last four trailer bytes.
        ReDim b(ms.Length + 8)
        ms.Read(b, 4, ms.Length)
        b(0) = 2 : b(1) = 2 : b(2) = 2 : b(3) = 2
        b(b.Length - 1) = 3 : b(b.Length - 2) = 3 : b(b.Length - 3) = 3 : b(b.Length - 4) = 3
        ms.Dispose()

        Return b

L_EXIT:
        Exit Function

L_ERR:
        DealError(Err.Description & "  @  TcpSession.EncryptPacket")
        Resume Next
    End Function

    ''' <summary>
    ''' Runs when the TLS handshake finishes. The SslStream arrives as the async state. If
    ''' authentication failed, the session is closed; if it succeeded, the read loop starts in
    ''' DoSslDataReceive.
    ''' </summary>
    Public Sub DoAuthenticateAsServer(ar As IAsyncResult)
        On Error GoTo L_ERR

        ' Extract the SslStream from the asynchronous state object
        Dim sslStream As System.Net.Security.SslStream = CType(ar.AsyncState, SslStream)

        sslStream.EndAuthenticateAsServer(ar)

        If sslStream.IsAuthenticated = False Then
            sslStream.Close()
            OnClose()
            m_TLS = Nothing
            Exit Sub
        End If

        sslStream.BeginRead(m_ByteBlock, 0, m_ByteBlock.Length, New AsyncCallback(AddressOf DoSslDataReceive), sslStream)

L_EXIT:
        Exit Sub

L_ERR:
        DealError(Err.Description & "  @  TcpSession.DoAuthenticateAsServer")
        Resume Next
    End Sub

    ''' <summary>
    ''' The TLS version of DoReceive: it reads into the same m_ByteBlock and starts the next read
    ''' only after DoReceiveData has finished with the current one.
    ''' </summary>
    Public Sub DoSslDataReceive(ar As IAsyncResult)
        On Error GoTo L_ERR

        Dim sslStream As System.Net.Security.SslStream = CType(ar.AsyncState, SslStream)
        ' If EndRead fails, iLen stays at -1, so a failed read closes the session just like end of
        ' stream.
        Dim iLen As Integer = -1

        On Error Resume Next

        iLen = sslStream.EndRead(ar)
        On Error GoTo L_ERR

        If iLen <= 0 Then
            If m_TLS IsNot Nothing Then m_TLS.Close()
            m_TLS = Nothing
            OnClose()
            Exit Sub
        End If

        SyncLock Me
            DoReceiveData(iLen)
        End SyncLock
        sslStream.BeginRead(m_ByteBlock, 0, m_ByteBlock.Length, New AsyncCallback(AddressOf DoSslDataReceive), sslStream)
L_EXIT:
        Exit Sub

L_ERR:
        DealError(Err.Description & "  @  ServerTcpSession.DoSslDataReceive")
        Resume Next
    End Sub

    ''' <summary>
    ''' DoReceiveData only acts on Packet, Text and Binary.
    ''' </summary>
    Enum ClientSessionType
        Packet
        Text
        Binary
        EncryptedPacket
        SSLPacket
        SSLText
        Cloud
    End Enum

    ''' <summary>
    ''' These hooks do nothing here; a derived session overrides them to handle closes, malformed
    ''' input and received data.
    ''' </summary>
    Friend Overridable Sub OnClose()
    End Sub

    Friend Overridable Sub OnMalformed(sData As String)
    End Sub

    Friend Overridable Sub OnReceive(m_ByteBlock() As Byte, iLength As Integer)
    End Sub

    Friend Overridable Sub OnReceive(Packet As dbPacket)
    End Sub


    Friend Overridable Sub OnReceive(sText As String)
    End Sub

End Class
