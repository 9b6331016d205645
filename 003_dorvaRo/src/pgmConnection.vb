Imports System.Net
Imports System.Net.Sockets
Imports System.Text

''' <summary>
''' Asynchronous TCP client: Connect starts the connection, a successful connect sends Login and
''' starts a receive, and each completed receive is processed and then followed by a new receive.
''' </summary>
Public Class pgmConnection

    'Connection object for comms with PBX
    Private dataSocket As Socket
    Private Server As IPEndPoint

    Private dataSocketEventArg As New SocketAsyncEventArgs
    ''' <summary>
    ''' One receive buffer is shared by every receive; ProcessReceive reads this array directly,
    ''' which works because StartListen hands this same array to each receive.
    ''' </summary>
    Private Buffer(8191) As Byte
    Private MyString As New System.Text.StringBuilder
    Private BytesReceived As Integer

    'Event for updating connection status
    Public Event ConnectionSuccessful(ByVal Connected As Boolean)

    'Event for a successful receive
    Public Event ReceiveSuccessful()

    Public Connected As Boolean = False

    'For processing of extension ID packets
    Public Event ProcessExtID(ByVal PacketBuffer As List(Of Byte), ByVal FieldLength As Integer)

    Public Event nameExtID(ByVal PacketBuffer As List(Of Byte), ByVal FieldLength As Integer)


    ''' <summary>
    ''' Expected payload length, taken from header bytes 10-11.
    ''' </summary>
    Private PacketLength As Integer
    ''' <summary>
    ''' Collects payload across receives until PacketLength bytes are held.
    ''' </summary>
    Private PacketBuffer As New List(Of Byte)
    Friend Shared NameDataBuffer() As Byte
    Private StillReceiving As Boolean = False
    Private FieldLength As Integer
    Private PacketChapter As Byte
    Private PacketPage As Byte

    Private updateNameString As String

    Public Sub Connect()

        On Error GoTo ErrHandler

        ' The port is fixed at 5090; only the IP address comes from xConfig.
        Server = New IPEndPoint(IPAddress.Parse(xConfig.Value("IP", Nothing)), 5090)

        'Start connection to PBX
        dataSocket = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)

        dataSocketEventArg = New SocketAsyncEventArgs()
        AddHandler dataSocketEventArg.Completed, AddressOf GotDataEvent

        dataSocketEventArg.RemoteEndPoint = Server
        ' ProcessReceive and ProcessSend read the socket back from UserToken.
        dataSocketEventArg.UserToken = dataSocket

        dataSocket.ConnectAsync(dataSocketEventArg)

        Exit Sub
ErrHandler:
        DealError(Err.Description & " @ pgmConnection.Connect")
        Resume Next

    End Sub

    Public Sub Close()

        On Error GoTo ErrHandler

        Connected = False

        If dataSocket IsNot Nothing Then
            dataSocket.Close()
        End If

        Exit Sub
ErrHandler:
        DealError(Err.Description & " @ pgmConnection.Close")
        Resume Next

    End Sub

    Private Sub GotDataEvent(ByVal sender As Object, ByVal e As SocketAsyncEventArgs)

        On Error GoTo ErrHandler

        Select Case e.LastOperation
            Case SocketAsyncOperation.Connect
                ProcessConnect(e)
            Case SocketAsyncOperation.Receive
                ProcessReceive(e)
                ' Each receive uses new event args from StartListen, so they are disposed once
                ' handled.
                e.Dispose()
            Case SocketAsyncOperation.Send
                ProcessSend(e)
            Case Else
                'This exception will only occur during development
                Throw New Exception("Invalid operation")
        End Select

        Exit Sub
ErrHandler:
        DealError(Err.Description & " @ pgmConnection.GotDataEvent")
        Resume Next

    End Sub

    Private Sub ProcessConnect(ByVal e As SocketAsyncEventArgs)

        On Error GoTo ErrHandler

        If e.SocketError = SocketError.Success Then
            ' Login goes out before the first receive is started; its reply is what triggers the
            ' extension request.
            SendData(pgmSamsung.pack.Login)
            StartListen()
        Else
            Throw New SocketException(e.SocketError)
        End If

        Exit Sub
ErrHandler:
        DealError(Err.Description & " @ pgmConnection.ProcessConnect")
        Resume Next

    End Sub

    Public Sub ProcessReceive(ByVal e As SocketAsyncEventArgs)

        On Error GoTo ErrHandler

        Dim dataSocket As Socket = e.UserToken

        If e.SocketError = SocketError.Success Then

            ' A chunk starting with &H70 &H72 is taken as a new packet with an 18-byte header; any
            ' other chunk continues the current payload.
            If Buffer(0) = &H70 And Buffer(1) = &H72 Then

                ' The array holds BytesTransferred - 18 bytes. A 30-byte chunk gives 12 payload
                ' bytes copied from offset 18; an 18-byte chunk gives an empty array and no copy.
                Dim tempPacketBuffer(e.BytesTransferred - 19) As Byte
                PacketLength = Buffer(10) * 256 + Buffer(11)

                If tempPacketBuffer.Length > 0 Then Array.Copy(Buffer, 18, tempPacketBuffer, 0, e.BytesTransferred - 18)
                PacketBuffer.AddRange(tempPacketBuffer)
                ' Only the low byte of the field length is read.
                FieldLength = Buffer(7)
                PacketChapter = Buffer(4)
                PacketPage = Buffer(5)
            Else
                Dim tempPacketBuffer(e.BytesTransferred - 1) As Byte
                Array.Copy(Buffer, tempPacketBuffer, e.BytesTransferred)
                PacketBuffer.AddRange(tempPacketBuffer)

            End If


            Dim startLen As Integer = 0
            Dim extcount As Integer = 0

            ' With PacketLength 300, a first chunk of 218 bytes adds 200 and waits; a second chunk
            ' of 100 brings the count to 300, and the packet is handled.
            If PacketBuffer.Count >= PacketLength Then

                ' Chapter &H24 page 1 answers LoadExtensionNumbers; Connected becomes True only
                ' after that list is handled.
                If PacketChapter = &H24 And PacketPage = &H1 Then
                    pgmSamsung.ProcessExtID(PacketBuffer, FieldLength) 'deals with extension numbers. 
                    Connected = True
                End If

                ' A reply with &HFF and &HFF answers Login, so the extension request follows it;
                ' the 400 ms sleep blocks this callback before the next receive starts.
                If PacketChapter = &HFF And PacketPage = &HFF Then


                    SendData(pgmSamsung.pack.LoadExtensionNumbers)

                    Threading.Thread.Sleep(400)

                End If
                PacketBuffer.Clear()
                ' PacketChapter and PacketPage keep the last header's values, so a 0/0 header
                ' closes the connection once its payload is complete.
                If PacketChapter = &H0 And PacketPage = &H0 Then

                    Close()

                End If
                PacketBuffer.Clear()
            End If

        Else

            ' A failed receive closes the socket; the StartListen below then finds it not
            ' connected and starts nothing.
            Close()

        End If


        ' Re-arming here keeps one receive pending for as long as the socket stays connected.
        StartListen()

        Exit Sub
ErrHandler:
        DealError(Err.Description & " @ pgmConnection.ProcessReceive")
        Resume Next

    End Sub

    Private Sub ProcessSend(ByVal e As SocketAsyncEventArgs)

        On Error GoTo ErrHandler

        If e.SocketError = SocketError.Success Then

            Dim dataSocket As Socket = e.UserToken
            ' ReceiveAsync returns False when it finished at once; no Completed event is raised
            ' then, so the result is processed here.
            Dim willRaiseEvent As Boolean = dataSocket.ReceiveAsync(e)

            If Not willRaiseEvent Then
                ProcessReceive(e)
            End If

        Else
            Throw New SocketException(e.SocketError)
        End If

        Exit Sub
ErrHandler:
        DealError(Err.Description & " @ pgmConnection.ProcessSend")
        Resume Next

    End Sub

    Friend Sub StartListen()

        On Error GoTo ErrHandler

        If dataSocket Is Nothing = False And dataSocket.Connected Then

            Dim e As New SocketAsyncEventArgs()
            ' Clearing stops bytes from an earlier, longer chunk from lingering past the new data.
            Array.Clear(Buffer, 0, Buffer.Length)
            e.SetBuffer(Buffer, 0, Buffer.Length)
            AddHandler e.Completed, AddressOf GotDataEvent

            Dim willRaiseEvent As Boolean = True
            willRaiseEvent = dataSocket.ReceiveAsync(e)
            If Not willRaiseEvent Then
                ProcessReceive(e)
                ' Disposed here for the same reason as in GotDataEvent.
                e.Dispose()
            End If
        End If

        Exit Sub
ErrHandler:
        DealError(Err.Description & " @ pgmConnection.StartListen")
        Resume Next

    End Sub

    Public Sub SendData(ByVal SendBuffer() As Byte)

        On Error GoTo ErrHandler

        ' Empty buffers are not sent; the send is not awaited, and its args carry no completion
        ' handler.
        If SendBuffer.Length > 0 Then

            Dim data As New SocketAsyncEventArgs()
            data.SetBuffer(SendBuffer, 0, SendBuffer.Length)
            dataSocket.SendAsync(data)

        End If

        Exit Sub
ErrHandler:
        DealError(Err.Description & " @ pgmConnection.SendData")
        Resume Next

    End Sub

End Class
