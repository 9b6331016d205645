' Stand-in for the UCMA signalling library (Microsoft.Rtc.Signaling), which is a Lync/OCS host library that
' can't be had. It carries the SIP dialogue of one remote party over a plain TCP (or TLS) link: the front end
' connects, sends INVITE (its From: URI names it), then INFO requests whose body is CSTA XML, and BYE to end;
' each is framed as SIP is (start line, headers, blank line, Content-Length bytes of body). Only the members
' that the gateway calls are here.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Namespace Microsoft.Rtc.Signaling

    Public Enum MessageType
        Info
    End Enum

    Public Enum SignalingState
        Incoming
        Established
        Terminated
    End Enum

    ''' <summary>One SIP request or response: the start line, the headers and the body.</summary>
    Public Class SipMessageData
        Public StartLine As String = ""
        Public Headers As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Public Body As Byte() = New Byte() {}

        Public Function GetMessageBodyString() As String
            Return Encoding.UTF8.GetString(Body)
        End Function

        Public ReadOnly Property Method As String
            Get
                Return UCase(Left(StartLine, InStr(StartLine & " ", " ") - 1))
            End Get
        End Property

        ''' <summary>Reads one message off the stream, or Nothing at its end.</summary>
        Public Shared Function Read(s As Stream) As SipMessageData
            Dim m As New SipMessageData
            Dim sLine As String = ReadLine(s)
            Do While sLine IsNot Nothing AndAlso sLine.Length = 0
                sLine = ReadLine(s)
            Loop
            If sLine Is Nothing Then Return Nothing
            m.StartLine = sLine
            Do
                sLine = ReadLine(s)
                If sLine Is Nothing Then Return Nothing
                If sLine.Length = 0 Then Exit Do
                Dim i As Integer = InStr(sLine, ":")
                If i > 0 Then m.Headers(Trim(Left(sLine, i - 1))) = Trim(Mid(sLine, i + 1))
            Loop
            Dim iLen As Integer = CInt(Val(If(m.Headers.ContainsKey("Content-Length"), m.Headers("Content-Length"), "0")))
            ReDim m.Body(iLen - 1)
            Dim iRead As Integer = 0
            Do While iRead < iLen
                Dim n As Integer = s.Read(m.Body, iRead, iLen - iRead)
                If n <= 0 Then Return Nothing
                iRead += n
            Loop
            Return m
        End Function

        Private Shared Function ReadLine(s As Stream) As String
            Dim b As New List(Of Byte)
            Do
                Dim c As Integer = s.ReadByte()
                If c < 0 Then Return Nothing
                If c = 10 Then Exit Do
                If c <> 13 Then b.Add(CByte(c))
            Loop
            Return Encoding.UTF8.GetString(b.ToArray)
        End Function

        ''' <summary>The bytes of a message with these parts.</summary>
        Public Shared Function Format(sStartLine As String, sContentType As String, body() As Byte, Optional sExtra As String = "") As Byte()
            Dim sHead As String = sStartLine & vbCrLf & sExtra
            If Len(sContentType) > 0 Then sHead &= "Content-Type: " & sContentType & vbCrLf
            sHead &= "Content-Length: " & body.Length & vbCrLf & vbCrLf
            Dim h() As Byte = Encoding.UTF8.GetBytes(sHead)
            Dim d(h.Length + body.Length - 1) As Byte
            h.CopyTo(d, 0)
            body.CopyTo(d, h.Length)
            Return d
        End Function
    End Class

    Public Class SignalingHeader
        Public Property Name As String
        Public Property Value As String
    End Class

    Public Class SignalingParticipant
        Public Property Uri As String = ""
    End Class

    Public Class SignalingConnection
        Friend Client As TcpClient
        Public ReadOnly Property IsConnected As Boolean
            Get
                Return Client IsNot Nothing AndAlso Client.Connected
            End Get
        End Property
    End Class

    Public Class SipRequestReceivedEventArgs : Inherits EventArgs
        Public Property RequestData As SipMessageData
    End Class

    Public Class InvitationAcceptedEventArgs : Inherits EventArgs
    End Class

    Public Class SipResponseReceivedEventArgs : Inherits EventArgs
    End Class

    Public Class RedirectingEventArgs : Inherits EventArgs
    End Class

    Public Class ReferReceivedEventArgs : Inherits EventArgs
    End Class

    Public Class SignalingStateChangedEventArgs : Inherits EventArgs
        Public Property State As SignalingState
    End Class

    ''' <summary>An INFO request from the remote party; SendResponse answers it on the same link.</summary>
    Public Class MessageReceivedEventArgs : Inherits SipRequestReceivedEventArgs
        Friend Session As SignalingSession

        ''' <summary>
        ''' Only the status code, content type and body are written: oHeaders is ignored. UCMA adds
        ''' the given headers to the response.
        ''' </summary>
        Public Sub SendResponse(iCode As Integer, oContentType As System.Net.Mime.ContentType, sBody As String, oHeaders As IEnumerable(Of SignalingHeader))
            Session.Write(SipMessageData.Format("SIP/2.0 " & iCode & " " & If(iCode = 200, "OK", "Response"), If(oContentType Is Nothing, "", oContentType.ToString), Encoding.UTF8.GetBytes(If(sBody, ""))))
        End Sub
    End Class

    ''' <summary>The SIP dialogue with one remote party, from its INVITE to BYE.</summary>
    Public Class SignalingSession
        ''' <summary>
        ''' Of these events, this stub raises only MessageReceived, StateChanged and
        ''' TerminatedByRemote. The others can be subscribed to but never fire, whereas UCMA raises
        ''' them when the matching SIP exchange happens.
        ''' </summary>
        Public Event InvitationAccepted As EventHandler(Of InvitationAcceptedEventArgs)
        Public Event InvitationCompleted As EventHandler(Of SipRequestReceivedEventArgs)
        Public Event MessageReceived As EventHandler(Of MessageReceivedEventArgs)
        Public Event ProvisionalResponseReceived As EventHandler(Of SipResponseReceivedEventArgs)
        Public Event Redirecting As EventHandler(Of RedirectingEventArgs)
        Public Event ReferReceived As EventHandler(Of ReferReceivedEventArgs)
        Public Event ReInviteReceived As EventHandler(Of SipRequestReceivedEventArgs)
        Public Event RenegotiationToRefreshNeeded As EventHandler(Of EventArgs)
        Public Event StateChanged As EventHandler(Of SignalingStateChangedEventArgs)
        Public Event TerminatedByRemote As EventHandler(Of SipRequestReceivedEventArgs)

        Public ReadOnly Property RemoteParticipant As New SignalingParticipant
        Public ReadOnly Property Connection As New SignalingConnection
        Public Property State As SignalingState = SignalingState.Incoming
        Private ReadOnly m_Stream As Stream
        Private ReadOnly m_WriteLock As New Object

        Friend Sub New(c As TcpClient, s As Stream, invite As SipMessageData)
            Connection.Client = c
            m_Stream = s
            Dim sFrom As String = If(invite.Headers.ContainsKey("From"), invite.Headers("From"), "")
            If InStr(sFrom, "<") > 0 Then sFrom = Mid(sFrom, InStr(sFrom, "<") + 1)
            RemoteParticipant.Uri = Left(sFrom, InStr(sFrom & ">", ">") - 1)
        End Sub

        ''' <summary>Answers the INVITE with 200 OK and starts taking the party's requests.</summary>
        Public Sub Accept()
            Write(SipMessageData.Format("SIP/2.0 200 OK", "", New Byte() {}))
            SetState(SignalingState.Established)
            Dim t As New Thread(AddressOf Receive)
            t.IsBackground = True
            t.Start()
        End Sub

        Public Sub SendMessage(eType As MessageType, oContentType As System.Net.Mime.ContentType, body() As Byte)
            If Not Connection.IsConnected Then Throw New InvalidOperationException("The session is not connected")
            ' eType plays no part here: every message goes out as an INFO request. UCMA sends the
            ' kind of message that eType names.
            Write(SipMessageData.Format("INFO " & RemoteParticipant.Uri & " SIP/2.0", oContentType.ToString, body))
        End Sub

        Public Sub Terminate()
            If State = SignalingState.Terminated Then Exit Sub
            Try
                Write(SipMessageData.Format("BYE " & RemoteParticipant.Uri & " SIP/2.0", "", New Byte() {}))
            Catch
            End Try
            Close()
        End Sub

        Friend Sub Write(d() As Byte)
            SyncLock m_WriteLock
                m_Stream.Write(d, 0, d.Length)
                m_Stream.Flush()
            End SyncLock
        End Sub

        Private Sub Receive()
            Do
                Dim m As SipMessageData = Nothing
                Try
                    m = SipMessageData.Read(m_Stream)
                Catch
                End Try
                If m Is Nothing OrElse State = SignalingState.Terminated Then Exit Do
                ' Requests other than INFO and BYE are dropped here without any response. For
                ' example, a re-INVITE raises no ReInviteReceived, as it would in UCMA.
                Select Case m.Method
                    Case "INFO"
                        RaiseEvent MessageReceived(Me, New MessageReceivedEventArgs With {.RequestData = m, .Session = Me})
                    Case "BYE"
                        Write(SipMessageData.Format("SIP/2.0 200 OK", "", New Byte() {}))
                        Exit Do
                End Select
            Loop
            If State <> SignalingState.Terminated Then
                Close()
                RaiseEvent TerminatedByRemote(Me, New SipRequestReceivedEventArgs)
            End If
        End Sub

        Private Sub Close()
            SetState(SignalingState.Terminated)
            Try
                Connection.Client.Close()
            Catch
            End Try
        End Sub

        Private Sub SetState(e As SignalingState)
            State = e
            RaiseEvent StateChanged(Me, New SignalingStateChangedEventArgs With {.State = e})
        End Sub
    End Class

    Public Class SessionReceivedEventArgs : Inherits EventArgs
        Public Property Session As SignalingSession
    End Class

    ''' <summary>Listens on 127.0.0.1:port (TLS when a certificate is given) and hands on each party's session once it has sent INVITE.</summary>
    Public Class SignalingListener
        Public Event SessionReceived As EventHandler(Of SessionReceivedEventArgs)
        Private ReadOnly m_Listener As TcpListener
        Private ReadOnly m_Certificate As System.Security.Cryptography.X509Certificates.X509Certificate

        Public Sub New(iPort As Integer, Optional oCertificate As System.Security.Cryptography.X509Certificates.X509Certificate = Nothing)
            m_Listener = New TcpListener(IPAddress.Loopback, iPort)
            m_Certificate = oCertificate
        End Sub

        Public ReadOnly Property Port As Integer
            Get
                Return CType(m_Listener.LocalEndpoint, IPEndPoint).Port
            End Get
        End Property

        Public Sub Start()
            m_Listener.Start()
            Dim t As New Thread(AddressOf AcceptLoop)
            t.IsBackground = True
            t.Start()
        End Sub

        Public Sub [Stop]()
            m_Listener.Stop()
        End Sub

        Private Sub AcceptLoop()
            Do
                Dim c As TcpClient
                Try
                    c = m_Listener.AcceptTcpClient()
                Catch
                    Exit Do
                End Try
                ThreadPool.QueueUserWorkItem(Sub() Welcome(c))
            Loop
        End Sub

        Private Sub Welcome(c As TcpClient)
            Try
                Dim s As Stream = c.GetStream
                If m_Certificate IsNot Nothing Then
                    Dim ssl As New Security.SslStream(s)
                    ssl.AuthenticateAsServer(m_Certificate)
                    s = ssl
                End If
                Dim m As SipMessageData = SipMessageData.Read(s)
                If m Is Nothing OrElse m.Method <> "INVITE" Then
                    c.Close()
                    Exit Sub
                End If
                RaiseEvent SessionReceived(Me, New SessionReceivedEventArgs With {.Session = New SignalingSession(c, s, m)})
            Catch
                c.Close()
            End Try
        End Sub
    End Class
End Namespace
