Option Strict On
Option Explicit On

Imports System.Net.Sockets
Imports System.IO

Module uaCSTAHandsets

    ''' <summary>
    ''' CstaEndpoint.DoReceive reads m_Debug from this instance and passes each complete message to
    ''' its ReceiveText, so it must be set before any endpoint receives data.
    ''' </summary>
    Public gEquipment As Equipment

#Region "Diagnostics"

    ''' <summary>
    ''' Lock object that serializes DiagnosticsOutputDev, so concurrent receive callbacks cannot
    ''' interleave appends or race the size check and delete of a log file.
    ''' </summary>
    Private mrFile As New Object
    
    Public Sub DiagnosticsOutputDev(ByVal ep As System.Net.IPEndPoint, ByVal sText As String)
            On Error GoTo PROC_ERR

            SyncLock mrFile

                Dim sFilePrev As String
                sFilePrev = My.Application.Info.DirectoryPath & "\Log\" & Replace(ep.ToString, ":", "_") & ".txt"

                ' Once a file passes 10,000,000 bytes it is deleted, and the append below starts a
                ' new one, which caps each log at about that size.
                If File.Exists(sFilePrev) AndAlso FileLen(sFilePrev) > 10000000 Then
                    Kill(sFilePrev)
                End If

                My.Computer.FileSystem.WriteAllText(sFilePrev, Now.ToLongTimeString & "." & Now.Millisecond & ": " & sText & vbCrLf & vbCrLf, True)
                Call DiagnosticsOutput(ep.ToString & vbTab & sText, "", "", "")

            End SyncLock

PROC_EXIT:
            Exit Sub

PROC_ERR:
            Call DealError(Err.Description & "  @  DiagnosticsOutputDev")
            Resume PROC_EXIT

        End Sub

#End Region

End Module

Public Class CstaEndpoint
    Inherits System.Net.IPEndPoint

    Private m_Socket As Socket
    ''' <summary>
    ''' The VB upper bound gives 8193 elements, but each read asks for at most 8192 bytes.
    ''' </summary>
    Private m_ByteBlock(8192) As Byte
    Private m_Text As String = ""
    ''' <summary>
    ''' The decoder is kept across reads so that a multi-byte UTF-8 sequence split between two reads
    ''' is completed on the next call rather than lost.
    ''' </summary>
    Private m_Decoder As System.Text.Decoder = System.Text.Encoding.UTF8.GetDecoder()

    Private mrSync As New Object

    Public Sub New(ByVal _socket As Socket)
        ' ToString is overridden below, so callers and logs see the socket's remote endpoint
        ' rather than this base address.
        MyBase.New(2130706433L, 0)

        ' Errors are ignored here; if the socket is not connected afterwards it is closed and set
        ' to Nothing, which Send and DoReceive treat as closed.
        On Error Resume Next
        m_Socket = _socket
        m_Socket.SendTimeout = 30000
        m_Socket.BeginReceive(m_ByteBlock, 0, 8192, SocketFlags.None, New AsyncCallback(AddressOf DoReceive), m_Socket)

        If Not m_Socket.Connected Then
            m_Socket.Close(2)
            m_Socket = Nothing
        End If
    End Sub

    Public Sub Send(ByVal Bytes() As Byte)

        On Error GoTo PROC_ERR

        If (m_Socket IsNot Nothing) Then m_Socket.Send(Bytes)

PROC_EXIT:
        Exit Sub

PROC_ERR:
        Call DealError(Err.Description & "  @  CstaEndpoint.Send")
        Resume PROC_EXIT

    End Sub

    Public Overrides Function ToString() As String
        If (m_Socket IsNot Nothing) Then Return m_Socket.RemoteEndPoint.ToString()
        Return ""
    End Function

    Friend Sub DoReceive(ByVal ar As IAsyncResult)

        On Error GoTo PROC_ERR

        If m_Socket Is Nothing Then GoTo PROC_EXIT
        Dim iBytesRead As Int32
        If m_Socket.Connected Then
            On Error Resume Next
            ' EndReceive errors are ignored and leave iBytesRead at 0, so a failed read takes the
            ' close path below just like a peer shutdown.
            iBytesRead = m_Socket.EndReceive(ar)
            On Error GoTo PROC_ERR
        End If

        If iBytesRead = 0 Then
            m_Socket.Close()
            m_Socket = Nothing
            GoTo PROC_EXIT
        End If

        Dim sBlock As String
        Dim lLen As Int32
        Dim lChars As Int32
        ' The array bound is one more than the char count, but the string uses only the length
        ' GetChars returns.
        Dim aChars(m_Decoder.GetCharCount(m_ByteBlock, 0, iBytesRead)) As Char
        sBlock = New String(aChars, 0, m_Decoder.GetChars(m_ByteBlock, 0, iBytesRead, aChars, 0))

        SyncLock mrSync
            m_Text &= sBlock

            ' Messages are framed like HTTP: a header block ending in a blank line, then a body
            ' whose UTF-8 byte count is given by Content-Length.
            Do While InStr(m_Text, vbCrLf & vbCrLf) > 0

                If gEquipment.m_Debug > 3 Then DiagnosticsOutputDev(Me, "TCP" & vbTab & sBlock)

                sBlock = Left(m_Text, InStr(m_Text, vbCrLf & vbCrLf) - 1)
                ' The offset 16 skips "Content-Length:" plus one space, and Val stops at the first
                ' non-digit. If the header is absent, InStr returns 0 and the number is read from
                ' the 16th character of the header instead.
                lLen = CInt(Val(Mid(sBlock, InStr(sBlock, "Content-Length:", CompareMethod.Text) + 16)))
                m_Text = Mid(m_Text, InStr(m_Text, vbCrLf & vbCrLf) + 4)

                ' m_Text holds decoded chars, so the byte length is converted to a char count
                ' first; -1 means the body has not fully arrived.
                lChars = CharsForBytes(m_Text, lLen)
                If lChars >= 0 Then
                    sBlock &= Left(m_Text, lChars)
                    m_Text = Mid(m_Text, lChars + 1)
                    gEquipment.ReceiveText(sBlock, Me)
                Else
                    ' The header is put back in front so the whole message is parsed again after
                    ' more data arrives.
                    m_Text = sBlock & vbCrLf & vbCrLf & m_Text
                    If gEquipment.m_Debug > 2 Then DiagnosticsOutputDev(Me, "Fragment" & vbTab & m_Text)
                    Exit Do
                End If
            Loop

        End SyncLock

PROC_RECEIVE:
        On Error Resume Next
        ' A new read is started even after an error, because PROC_ERR resumes here, so one bad
        ' message does not stop receiving.
        m_Socket.BeginReceive(m_ByteBlock, 0, 8192, SocketFlags.None, New AsyncCallback(AddressOf DoReceive), m_Socket)

        On Error GoTo PROC_ERR
        If m_Socket Is Nothing Then GoTo PROC_EXIT
        If Not m_Socket.Connected Then
            m_Socket.Close(2)
            m_Socket = Nothing
        End If

PROC_EXIT:
        Exit Sub

PROC_ERR:
        Call DealError(Err.Description & "  @  TcpSession.DoReceive")
        Resume PROC_RECEIVE

    End Sub

    ''' <summary>
    ''' Walks sText one code point at a time, summing UTF-8 byte counts until lBytes is reached. For
    ''' "éa" with lBytes 3, "é" adds 2 and "a" adds 1, giving 2 chars. It returns 0 for lBytes 0 and
    ''' -1 if the text runs out first.
    ''' </summary>
    Private Function CharsForBytes(ByVal sText As String, ByVal lBytes As Int32) As Int32
        Dim iChars As Int32 = 0
        Dim iBytes As Int32 = 0
        Do While iBytes < lBytes
            If iChars >= sText.Length Then Return -1
            Dim iStep As Int32 = 1
            If Char.IsSurrogatePair(sText, iChars) Then iStep = 2
            iBytes += System.Text.Encoding.UTF8.GetByteCount(sText.Substring(iChars, iStep))
            iChars += iStep
        Loop
        Return iChars
    End Function

End Class
