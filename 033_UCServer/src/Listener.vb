Imports System.Net.Sockets
Imports System.Net
Imports System.Net.Security
Imports System.Security.Authentication
Imports System.Windows.Forms

Public Class Listener
    Public Encrypted As Boolean = False

    Dim m_tcpListen As TcpListener
    Dim m_TLS As SslStream
    Dim m_aTcpListen As TcpListener
    Dim m_Type As TcpSession.ClientSessionType
    Dim m_Tag As String = ""

    ''' <summary>
    ''' Starts listening on the port on every local interface and arms one asynchronous accept; a
    ''' tag of "TLS" or "WSS" selects the TcpClient path that wraps each connection in SslStream,
    ''' and any other tag selects the plain socket path.
    ''' </summary>
    Public Sub Initialize(ByVal iPort As Integer, Optional ByVal SessionType As TcpSession.ClientSessionType = TcpSession.ClientSessionType.Packet, Optional sTag As String = "")

        On Error GoTo ErrorHandler
        m_Type = SessionType
        m_Tag = sTag
        m_aTcpListen = New TcpListener(IPAddress.Any, iPort)
        m_aTcpListen.Start()
        If sTag = "TLS" Or sTag = "WSS" Then
            m_aTcpListen.BeginAcceptTcpClient(AddressOf DoAcceptSslClientCallback, m_aTcpListen)
        Else
            m_aTcpListen.BeginAcceptSocket(AddressOf DoAcceptSocketCallback, m_aTcpListen)
        End If

        Exit Sub
' Errors are logged with the method name and execution resumes at the next statement, so a failed
' Start still reaches the accept call.
ErrorHandler:
        DealErrorSvr(Err.Description & "  @  Listener.Initialize")
        Resume Next
    End Sub

    Sub DoAcceptSslClientCallback(ByVal ar As IAsyncResult)
        On Error GoTo ErrorHandler
        Dim sIP As String = ""
        Dim m_TcpListener As TcpListener
        Dim m_TcpClient As TcpClient
        Dim cs As ServerTcpSession
        ' The listener comes back as the async state passed to BeginAcceptTcpClient, so the
        ' callback needs no field to find it.
        m_TcpListener = ar.AsyncState
        ' From here errors are skipped, so a failed accept or session constructor leaves cs as
        ' Nothing and control still reaches the re-arm below.
        On Error Resume Next
        m_TcpClient = m_TcpListener.EndAcceptTcpClient(ar)
        cs = New ServerTcpSession(m_TcpClient)

        If Not cs Is Nothing Then
            cs.m_Type = m_Type
            cs.m_Tag = m_Tag
            sIP = m_TcpClient.Client.RemoteEndPoint.ToString
            gDefSession.ProcessSet(New QueueMessage("<Packet><Id>" & cs.m_Session.Id & "</Id><NoSendToHost/><Values><Host>" & Left(sIP, InStr(sIP & ":", ":") - 1) & "</Host></Values></Packet>"))
        End If

        ' Each callback arms the next accept, which keeps one accept pending at a time; without
        ' this line the listener would take only one client.
        m_TcpListener.BeginAcceptTcpClient(AddressOf DoAcceptSslClientCallback, m_TcpListener)

        Exit Sub
ErrorHandler:
        DealErrorSvr(Err.Description & "  @  Listener.DoAcceptSslClientCallback")
        Resume Next
    End Sub

    Sub DoAcceptSocketCallback(ByVal ar As IAsyncResult)
        On Error GoTo ErrorHandler
        Dim sIP As String = ""
        Dim m_TcpListener As TcpListener
        Dim cs As ServerTcpSession
        Dim pck As dbPacket
        m_TcpListener = ar.AsyncState
        On Error Resume Next
        ' The second argument True makes the constructor start receiving at once, so reading
        ' begins before the type, tag and Encrypted flag are copied onto the session.
        cs = New ServerTcpSession(m_TcpListener.EndAcceptSocket(ar), True)
        cs.Encrypted = Encrypted
        On Error GoTo ErrorHandler

        ''check if localhost or if remoteaccess
        If Not cs Is Nothing AndAlso Not cs.m_Socket Is Nothing Then
            cs.m_Type = m_Type
            cs.m_Tag = m_Tag
            sIP = cs.m_Socket.RemoteEndPoint.ToString

            If Database.gRunAsExe Then
                If Left(cs.m_Socket.RemoteEndPoint.ToString, 9) <> "127.0.0.1" Then ''do not close localhost
                    cs.m_Socket.Close()
                End If
            End If

            ' A tagged listener also records the application tag and queues a "TextInit" command
            ' carrying the tag and session id on the session's own command queue.
            If Len(m_Tag) > 0 Then
                gDefSession.ProcessSet(New QueueMessage("<Packet><Id>" & cs.m_Session.Id & "</Id><NoSendToHost/><Values><Host>" & Left(sIP, InStr(sIP & ":", ":") - 1) & "</Host><Application>" & m_Tag & "</Application></Values></Packet>"))
                pck = New dbPacket("Packet", "Command=TextInit")
                pck.Value("Tag") = m_Tag
                pck.Value("SessionId") = cs.m_Session.Id
                Queue.EnqueuePacket(pck, cs, cs.m_qiCommand)
            Else
                gDefSession.ProcessSet(New QueueMessage("<Packet><Id>" & cs.m_Session.Id & "</Id><NoSendToHost/><Values><Host>" & Left(sIP, InStr(sIP & ":", ":") - 1) & "</Host></Values></Packet>"))
            End If

        End If

        m_TcpListener.BeginAcceptSocket(AddressOf DoAcceptSocketCallback, m_TcpListener)

        Exit Sub
ErrorHandler:
        DealErrorSvr(Err.Description & "  @  Listener.DoAcceptSocketCallback")
        Resume Next
    End Sub

End Class

Friend Class ServerTcpSession
    Inherits TcpSession

    Friend m_Session As dbEntity
    ''' <summary>
    ''' Per-session command queue with an unsignalled event. The TLS and cloud constructors replace
    ''' it with a fresh instance.
    ''' </summary>
    Friend m_qiCommand As New QueueInfo("Session", New Queue(Of QueueMessage), New Threading.ManualResetEvent(False))
    Public Valid As Boolean = False
    Public Secured As Boolean = False
    Public TenantId As String = ""
    Public IsUTC As Boolean = False
    ''' <summary>
    ''' Bytes of an incomplete length-prefixed frame that are kept between reads by the byte-level
    ''' OnReceive.
    ''' </summary>
    Private m_FrameRest() As Byte = {}

    Public Sub New(ByVal ConnSocket As Socket, Optional bReceive As Boolean = True)
        MyBase.New()
        On Error GoTo ErrorHandler

        m_Socket = ConnSocket
        ' dbCommandTimeout is in seconds and SendTimeout is in milliseconds, so a value of 30
        ' gives 30000.
        m_Socket.SendTimeout = Database.dbCommandTimeout * 1000
        ' Each connection gets a new session record. It points back to this object, so the entity
        ' collections can later drop it in OnClose.
        m_Session = gDefSession.AddNew
        m_Session.HostSession = Me
        m_Session("Start") = Now.ToUniversalTime
        Monitor.CheckMatch("ADD", "SESSION", m_Session, "ID,", Nothing)
        Valid = True
        If bReceive Then
            On Error Resume Next
            ''########################################################ASYNCHRONOUS DO RECEIVE
            m_Socket.BeginReceive(m_ByteBlock, 0, 8192, SocketFlags.None, New AsyncCallback(AddressOf DoReceive), m_Socket)
            On Error GoTo ErrorHandler
            If Not m_Socket.Connected Then
                OnClose()
                ' Close(2) waits up to two seconds for pending data before releasing the socket.
                ' Setting m_Socket to Nothing then makes the listener's cs.m_Socket test skip this
                ' session.
                m_Socket.Close(2)
                m_Socket = Nothing
            End If
        End If
        Exit Sub
ErrorHandler:
        DealErrorSvr(Err.Description & "  @  ServerTcpSession.New1")
        Resume Next
    End Sub

    ''' <summary>
    ''' TLS variant: registers the session like the socket constructor, then hands the stream to a
    ''' server-side handshake. No receive is started here.
    ''' </summary>
    Public Sub New(ByRef ConnClient As TcpClient)
        MyBase.New()
        On Error GoTo ErrorHandler

        m_Socket = ConnClient.Client
        m_qiCommand = New QueueInfo("Session", New Queue(Of QueueMessage), New Threading.ManualResetEvent(False))
        m_Session = gDefSession.AddNew
        m_Session.HostSession = Me
        m_Session("Start") = Now.ToUniversalTime
        Valid = True
        Monitor.CheckMatch("ADD", "SESSION", m_Session, "ID,", Nothing)

        ' leaveInnerStreamOpen is False, so closing the SslStream also closes the client's network
        ' stream.
        m_TLS = New SslStream(ConnClient.GetStream(), False)
        ' No client certificate is required, only TLS 1.0, 1.1 and 1.2 are allowed, and
        ' certificate revocation is checked. DoAuthenticateAsServer receives the SslStream as
        ' state.
        m_TLS.BeginAuthenticateAsServer(serverCertificate, False, SslProtocols.Tls Or SslProtocols.Tls11 Or SslProtocols.Tls12, True, AddressOf DoAuthenticateAsServer, m_TLS)
        Exit Sub
ErrorHandler:
        DealErrorSvr(Err.Description & "  @  ServerTcpSession.New2")
        Resume Next
    End Sub

    Public Sub New(ByRef _QueueClient As Microsoft.ServiceBus.Messaging.QueueClient)
        MyBase.New()
        On Error GoTo ErrorHandler

        ' Cloud variant: the session talks through a CloudSocket wrapping the service-bus queue
        ' client instead of a socket.
        m_CloudSocket = New OnlineServices.CloudSocket(_QueueClient)
        m_qiCommand = New QueueInfo("Session", New Queue(Of QueueMessage), New Threading.ManualResetEvent(False))
        m_Session = gDefSession.AddNew
        m_Session.HostSession = Me
        m_Session("Start") = Now.ToUniversalTime
        Valid = True
        Monitor.CheckMatch("ADD", "SESSION", m_Session, "ID,", Nothing)
        Exit Sub
ErrorHandler:
        DealErrorSvr(Err.Description & "  @  ServerTcpSession.New3")
        Resume Next
    End Sub

    ''' <summary>
    ''' With Debug set on the session (Session Debug), each request and response it carries goes to the Debug monitors.
    ''' </summary>
    Friend Sub DebugCheck(ByVal sKind As String, ByVal Packet As dbPacket)
        If m_Session Is Nothing OrElse Not IsTrue(m_Session("Debug", "")) Then Exit Sub
        Monitor.SendDebug(m_Session, sKind, Packet)
    End Sub

    Friend Overrides Sub OnClose()
        On Error GoTo ErrorHandler
        Valid = False

        ' Runs before any registration is removed. ReleaseResource, keyed by this session's id,
        ' runs before the session itself is removed from gDefSession.
        Queue.QuickCommand("CloseQueue", "", m_qiCommand, Nothing)  ''This is a last packet to close all open SQL connections 
        Monitor.RemoveInvalidSessions()  ''do periodically to clean up
        Registration.RemoveHostSession(Me)

        gDefConnection.RemoveHostSession(Me)
        gDefDevice.RemoveHostSession(Me)
        gDefEquipment.RemoveHostSession(Me)
        gDefMedia.RemoveHostSession(Me)
        gDefService.RemoveHostSession(Me)
        gDefUser.RemoveHostSession(Me)
        gDefSystemPage.RemoveHostSession(Me)
        gDefSession.ReleaseResource(m_Session.Id, "", "*")
        gDefSession.RemoveHostSession(Me)

        Exit Sub
ErrorHandler:
        DealErrorSvr(Err.Description & "  @  ServerTcpSession.OnClose")
        Resume Next
    End Sub

    Friend Overrides Sub OnReceive(ByVal Packet As dbPacket)
        On Error GoTo ErrorHandler
        ' Local time of the last data received, updated by all three receive overloads.
        m_LastData = Now
        Queue.EnqueuePacket(Packet, Me, m_qiCommand)
        Exit Sub
ErrorHandler:
        DealErrorSvr(Err.Description & "  @  ServerTcpSession.OnReceive")
        Resume Next
    End Sub

    Friend Overrides Sub OnReceive(ByVal sText As String)
        On Error GoTo ErrorHandler
        ' Static keeps the text after the last CRLF between calls for this instance. For example,
        ' "A\r\nB" queues "A" and keeps "B", and a later "C\r\n" queues "BC".
        Static sLine As String = ""
        Dim pck As dbPacket
        Dim sPacket As String

        m_LastData = Now
        sLine &= sText
        While InStr(sLine, vbCrLf) > 0
            sPacket = Left(sLine, InStr(sLine, vbCrLf) - 1)
            sLine = Mid(sLine, InStr(sLine, vbCrLf) + 2)
            ' Empty lines are dropped, except on WS and WSS connections, where each empty line is
            ' still queued.
            If Len(sPacket) > 0 Or m_Tag = "WS" Or m_Tag = "WSS" Then  ''XML websSocket sends two extra chr() after a close first packet, but no ping back 
                pck = New dbPacket("Packet", "Command=TextCommand")
                pck.Value("Text") = sPacket
                pck.Value("Tag") = m_Tag
                Queue.EnqueuePacket(pck, Me, m_qiCommand)
            End If
        End While
        Exit Sub
ErrorHandler:
        DealErrorSvr(Err.Description & "  @  ServerTcpSession.OnReceive2")
        Resume Next
    End Sub

    Friend Overrides Sub OnReceive(ByVal m_ByteBlock() As Byte, iLength As Integer)
        On Error GoTo ErrorHandler
        Dim sPacket As Text.StringBuilder
        Dim lLength As Long
        Dim iPos As Integer = 0
        Dim pck As dbPacket
        ' The bytes of a frame that an earlier read left unfinished come first; a frame that is still short (its
        ' 4-byte head or its declared length not all here) waits in m_FrameRest for the next read
        m_ByteBlock = m_FrameRest.Concat(m_ByteBlock.Take(iLength)).ToArray()
        ' From here iLength counts the bytes still unparsed from iPos onward, and iPos starts at
        ' 0.
        iLength = m_ByteBlock.Length
        m_LastData = Now
        While iLength >= 4
            sPacket = New Text.StringBuilder
            ' Frame length is a little-endian 16-bit value from the first two head bytes; bytes
            ' three and four are ignored. Head 05 00 00 00 means 5 payload bytes, so the frame
            ' needs 9 bytes.
            lLength = m_ByteBlock(iPos) + (m_ByteBlock(iPos + 1) * 256)
            ' A frame whose payload has not fully arrived ends the loop with iPos still at its
            ' head, so the whole frame is kept for the next read.
            If lLength + 4 > iLength Then Exit While
            iPos += 4
            For i As Integer = iPos To iPos + lLength - 1
                ' Each byte becomes one character by its code, with no multi-byte text decoding.
                sPacket.Append(ChrW(m_ByteBlock(i)))
            Next
            iLength -= lLength + 4
            iPos += lLength
            ' NUL characters become the two-character text "\0", and carriage returns are stripped
            ' below.
            sPacket.Replace(Chr(0), "\0")
            pck = New dbPacket("Packet", "Command=TextCommand")
            pck.Value("Text") = Replace(sPacket.ToString, vbCr, "")
            pck.Value("Tag") = m_Tag
            Queue.EnqueuePacket(pck, Me, m_qiCommand)
        End While
        ' Keeps everything from the first unparsed byte. When every frame was complete, this
        ' leaves an empty array.
        m_FrameRest = m_ByteBlock.Skip(iPos).ToArray()
        Exit Sub
ErrorHandler:
        DealErrorSvr(Err.Description & "  @  ServerTcpSession.OnReceive3")
        Resume Next
    End Sub

End Class
