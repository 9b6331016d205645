Imports System.Runtime.InteropServices

''' <summary>
''' The TSAPI client library as the driver calls it: the stream and CSTA services of csta32.dll, the
''' private-data encoders of attprv32.dll, and helpers that read the event buffers byte by byte.
''' Strings go to the libraries as ANSI; private data that carries NUL bytes travels as a byte
''' buffer, one character per byte, as Connect_Worker builds its strings from the poll buffers.
''' </summary>
Public Module Tsapi

    ''' <summary>
    ''' A CSTA connection: the call id and the device, 72 bytes as in the event buffers.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi)>
    Public Structure avConnection
        ''' <summary>
        ''' Four bytes at offset 0, which tsapiGetConn reads from characters 1 to 4.
        ''' </summary>
        Public callId As Integer
        ''' <summary>
        ''' Marshalled inline as a 64-byte ANSI field, so the structure comes to 4 + 64 + 4 = 72
        ''' bytes.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=64)> Public Device As String
        ''' <summary>
        ''' The last four bytes, 69 to 72; tsapiGetConn ignores them.
        ''' </summary>
        Public devIDType As Integer
    End Structure

    ''' <summary>
    ''' The receivers of a DTMF tone; an empty list sends the tones to every other party.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi)>
    Public Structure avConnIDList
        ''' <summary>
        ''' The structure has room for just one party, so count can only describe zero receivers or
        ''' this one.
        ''' </summary>
        Public count As Integer
        Public party As avConnection
    End Structure

    ''' <summary>
    ''' The handle comes back through acsHandle and is the first argument of every other call in
    ''' this module. All text arguments go as NUL-terminated ANSI strings.
    ''' </summary>
    Public Declare Function acsOpenStream Lib "csta32.dll" (ByRef acsHandle As Integer, ByVal invokeIDType As Integer, ByVal invokeID As Integer, ByVal streamType As Integer, <MarshalAs(UnmanagedType.LPStr)> ByVal serverID As String, <MarshalAs(UnmanagedType.LPStr)> ByVal loginID As String, <MarshalAs(UnmanagedType.LPStr)> ByVal passwd As String, <MarshalAs(UnmanagedType.LPStr)> ByVal applicationName As String, ByVal acsLevelReq As Integer, <MarshalAs(UnmanagedType.LPStr)> ByVal apiVer As String, ByVal sendQSize As Integer, ByVal sendExtraBufs As Integer, ByVal recvQSize As Integer, ByVal recvExtraBufs As Integer, <MarshalAs(UnmanagedType.LPStr)> ByVal privateData As String) As Integer
    ''' <summary>
    ''' privateData is a plain Integer here and in most requests below, so a number is passed, not a
    ''' buffer.
    ''' </summary>
    Public Declare Function acsCloseStream Lib "csta32.dll" (ByVal acsHandle As Integer, ByVal invokeID As Integer, ByVal privateData As Integer) As Integer
    ''' <summary>
    ''' The Byte arrays are passed as pointers that the library fills. eventBufSize and numEvents
    ''' are ByRef so the library can write them back.
    ''' </summary>
    Public Declare Function acsGetEventPoll Lib "csta32.dll" (ByVal acsHandle As Integer, ByVal eventBuf() As Byte, ByRef eventBufSize As Integer, ByVal privateData() As Byte, ByRef numEvents As Integer) As Integer

    Public Declare Function cstaMonitorDevice Lib "csta32.dll" (ByVal acsHandle As Integer, ByVal invokeID As Integer, <MarshalAs(UnmanagedType.LPStr)> ByVal deviceID As String, <MarshalAs(UnmanagedType.LPStr)> ByVal monitorFilter As String, ByVal privateData As Integer) As Integer
    Public Declare Function cstaMonitorStop Lib "csta32.dll" (ByVal acsHandle As Integer, ByVal invokeID As Integer, ByVal monitorCrossRefID As Integer, ByVal privateData As Integer) As Integer
    ''' <summary>
    ''' This request takes no private data at all.
    ''' </summary>
    Public Declare Function cstaGetDeviceList Lib "csta32.dll" (ByVal acsHandle As Integer, ByVal invokeID As Integer, ByVal index As Integer, ByVal level As Integer) As Integer
    Public Declare Function cstaQueryDeviceInfo Lib "csta32.dll" (ByVal acsHandle As Integer, ByVal invokeID As Integer, <MarshalAs(UnmanagedType.LPStr)> ByVal device As String, ByVal privateData As Integer) As Integer
    Public Declare Function cstaQueryAgentState Lib "csta32.dll" (ByVal acsHandle As Integer, ByVal invokeID As Integer, <MarshalAs(UnmanagedType.LPStr)> ByVal device As String, ByVal privateData As Integer) As Integer
    Public Declare Function cstaQueryDoNotDisturb Lib "csta32.dll" (ByVal acsHandle As Integer, ByVal invokeID As Integer, <MarshalAs(UnmanagedType.LPStr)> ByVal device As String, ByVal privateData As Integer) As Integer
    Public Declare Function cstaQueryForwarding Lib "csta32.dll" (ByVal acsHandle As Integer, ByVal invokeID As Integer, <MarshalAs(UnmanagedType.LPStr)> ByVal device As String, ByVal privateData As Integer) As Integer
    Public Declare Function cstaQueryMsgWaitingInd Lib "csta32.dll" (ByVal acsHandle As Integer, ByVal invokeID As Integer, <MarshalAs(UnmanagedType.LPStr)> ByVal device As String, ByVal privateData As Integer) As Integer
    Public Declare Function cstaSnapshotDeviceReq Lib "csta32.dll" (ByVal acsHandle As Integer, ByVal invokeID As Integer, <MarshalAs(UnmanagedType.LPStr)> ByVal device As String, ByVal privateData As Integer) As Integer
    ''' <summary>
    ''' A Declare passes a Boolean as a 4-byte Win32 BOOL by default, as it does for the other
    ''' Boolean flags below.
    ''' </summary>
    Public Declare Function cstaSetDoNotDisturb Lib "csta32.dll" (ByVal acsHandle As Integer, ByVal invokeID As Integer, <MarshalAs(UnmanagedType.LPStr)> ByVal device As String, ByVal doNotDisturb As Boolean, ByVal privateData As Integer) As Integer
    Public Declare Function cstaSetForwarding Lib "csta32.dll" (ByVal acsHandle As Integer, ByVal invokeID As Integer, <MarshalAs(UnmanagedType.LPStr)> ByVal device As String, ByVal forwardingType As Integer, ByVal forwardingOn As Boolean, <MarshalAs(UnmanagedType.LPStr)> ByVal forwardDN As String, ByVal privateData As Integer) As Integer
    ''' <summary>
    ''' Unlike the other requests, this one takes its private data as an ANSI string rather than an
    ''' Integer.
    ''' </summary>
    Public Declare Function cstaSetAgentState Lib "csta32.dll" (ByVal acsHandle As Integer, ByVal invokeID As Integer, <MarshalAs(UnmanagedType.LPStr)> ByVal device As String, ByVal agentMode As Integer, <MarshalAs(UnmanagedType.LPStr)> ByVal agentID As String, <MarshalAs(UnmanagedType.LPStr)> ByVal agentGroup As String, <MarshalAs(UnmanagedType.LPStr)> ByVal agentPassword As String, <MarshalAs(UnmanagedType.LPStr)> ByVal privateData As String) As Integer

    Public Declare Function cstaMakeCall Lib "csta32.dll" (ByVal acsHandle As Integer, ByVal invokeID As Integer, <MarshalAs(UnmanagedType.LPStr)> ByVal callingDevice As String, <MarshalAs(UnmanagedType.LPStr)> ByVal calledDevice As String, ByVal privateData As Integer) As Integer
    ''' <summary>
    ''' An avConnection passed ByRef goes to the library as a pointer to the 72-byte structure.
    ''' </summary>
    Public Declare Function cstaAnswerCall Lib "csta32.dll" (ByVal acsHandle As Integer, ByVal invokeID As Integer, ByRef alertingCall As avConnection, ByVal privateData As Integer) As Integer
    Public Declare Function cstaClearConnection Lib "csta32.dll" (ByVal acsHandle As Integer, ByVal invokeID As Integer, ByRef activeCall As avConnection, ByVal privateData As Integer) As Integer
    Public Declare Function cstaHoldCall Lib "csta32.dll" (ByVal acsHandle As Integer, ByVal invokeID As Integer, ByRef activeCall As avConnection, ByVal reservation As Boolean, ByVal privateData As Integer) As Integer
    Public Declare Function cstaRetrieveCall Lib "csta32.dll" (ByVal acsHandle As Integer, ByVal invokeID As Integer, ByRef heldCall As avConnection, ByVal privateData As Integer) As Integer
    Public Declare Function cstaConsultationCall Lib "csta32.dll" (ByVal acsHandle As Integer, ByVal invokeID As Integer, ByRef activeCall As avConnection, <MarshalAs(UnmanagedType.LPStr)> ByVal calledDevice As String, ByVal privateData As Integer) As Integer
    Public Declare Function cstaDeflectCall Lib "csta32.dll" (ByVal acsHandle As Integer, ByVal invokeID As Integer, ByRef deflectCall As avConnection, <MarshalAs(UnmanagedType.LPStr)> ByVal calledDevice As String, ByVal privateData As Integer) As Integer
    ''' <summary>
    ''' Transfer and conference take the held connection first and then the active one.
    ''' </summary>
    Public Declare Function cstaTransferCall Lib "csta32.dll" (ByVal acsHandle As Integer, ByVal invokeID As Integer, ByRef heldCall As avConnection, ByRef activeCall As avConnection, ByVal privateData As Integer) As Integer
    Public Declare Function cstaConferenceCall Lib "csta32.dll" (ByVal acsHandle As Integer, ByVal invokeID As Integer, ByRef heldCall As avConnection, ByRef activeCall As avConnection, ByVal privateData As Integer) As Integer
    ''' <summary>
    ''' Reconnect takes them the other way round: the active connection first, then the held one.
    ''' </summary>
    Public Declare Function cstaReconnectCall Lib "csta32.dll" (ByVal acsHandle As Integer, ByVal invokeID As Integer, ByRef activeCall As avConnection, ByRef heldCall As avConnection, ByVal privateData As Integer) As Integer

    ''' <summary>
    ''' These Buf variants take the raw byte buffer. The public String wrappers below convert to and
    ''' from it through Bytes.
    ''' </summary>
    Private Declare Function cstaEscapeServiceBuf Lib "csta32.dll" Alias "cstaEscapeService" (ByVal acsHandle As Integer, ByVal invokeID As Integer, ByVal privateData() As Byte) As Integer
    Private Declare Function attQueryDeviceNameBuf Lib "attprv32.dll" Alias "attQueryDeviceName" (ByVal privateData() As Byte, <MarshalAs(UnmanagedType.LPStr)> ByVal device As String) As Integer
    Private Declare Function attSendDTMFToneBuf Lib "attprv32.dll" Alias "attSendDTMFTone" (ByVal privateData() As Byte, ByRef sender As avConnection, ByRef receivers As avConnIDList, <MarshalAs(UnmanagedType.LPStr)> ByVal tones As String, ByVal toneDuration As Integer, ByVal pauseDuration As Integer) As Integer
    Private Declare Function attV6SetAgentStateBuf Lib "attprv32.dll" Alias "attV6SetAgentState" (ByVal privateData() As Byte, ByVal workMode As Integer, ByVal reasonCode As Integer, ByVal enablePending As Boolean) As Integer

    ''' <summary>
    ''' Latin-1 maps bytes 0-255 to the characters 0-255 and back, one to one.
    ''' </summary>
    Friend ReadOnly Bytes As Text.Encoding = Text.Encoding.GetEncoding(28591)

    ''' <summary>
    ''' Sends the private data an att* encoder built, as an escape service request.
    ''' </summary>
    Public Function cstaEscapeService(ByVal acsHandle As Integer, ByVal invokeID As Integer, ByVal privateData As String) As Integer
        ' GetBytes turns each character into one byte, so a string built by the att wrappers goes
        ' back out byte for byte. Any character above 255 would turn into "?".
        Return cstaEscapeServiceBuf(acsHandle, invokeID, Bytes.GetBytes(privateData))
    End Function

    Public Function attQueryDeviceName(ByRef privateData As String, ByVal device As String) As Integer
        ' VB sizes an array by its upper bound, so the buffer is Len + 1 bytes: a 10-character
        ' string gives 11 bytes, and an empty one gives 1. The caller chooses the buffer size by
        ' the length of the string it passes in.
        Dim Buf(Len(privateData)) As Byte
        ' The encoder's return code is handed back unchanged.
        attQueryDeviceName = attQueryDeviceNameBuf(Buf, device)
        ' Every byte of the buffer comes back as one character, trailing NULs included, so
        ' privateData returns one character longer than it went in.
        privateData = Bytes.GetString(Buf)
    End Function

    Public Function attSendDTMFTone(ByRef privateData As String, ByRef sender As avConnection, ByRef receivers As avConnIDList, ByVal tones As String, ByVal toneDuration As Integer, ByVal pauseDuration As Integer) As Integer
        ' The same buffer round trip as attQueryDeviceName, with the buffer sized from the string
        ' passed in.
        Dim Buf(Len(privateData)) As Byte
        attSendDTMFTone = attSendDTMFToneBuf(Buf, sender, receivers, tones, toneDuration, pauseDuration)
        privateData = Bytes.GetString(Buf)
    End Function

    Public Function attV6SetAgentState(ByRef privateData As String, ByVal workMode As Integer, ByVal reasonCode As Integer, ByVal enablePending As Boolean) As Integer
        ' The same buffer round trip again, for the agent-state encoder.
        Dim Buf(Len(privateData)) As Byte
        attV6SetAgentState = attV6SetAgentStateBuf(Buf, workMode, reasonCode, enablePending)
        privateData = Bytes.GetString(Buf)
    End Function

    ''' <summary>
    ''' Reads a little-endian number from the characters of an event buffer, one byte each.
    ''' Example: ChrW(&amp;H34) &amp; ChrW(&amp;H12) gives &amp;H1234.
    ''' </summary>
    Public Function tsapiGetNum(ByVal sBytes As String) As Long
        ' The accumulator is a Long, so a 4-byte value never comes out negative: four &HFF
        ' characters give 4294967295, not -1.
        Dim lValue As Long = 0
        ' Walking from the last character to the first makes the last byte the most significant
        ' one. An empty string gives 0.
        For i As Integer = Len(sBytes) To 1 Step -1
            ' And &HFF keeps only the low byte of each character.
            lValue = lValue * 256 + (AscW(Mid(sBytes, i, 1)) And &HFF)
        Next
        Return lValue
    End Function

    ''' <summary>
    ''' Turns a 72-byte connection (call id, 64-byte device, id type) into "device-callid". An empty
    ''' connection gives "".
    ''' </summary>
    Public Function tsapiGetConn(ByVal sConn As String) As String
        ' Characters 5 to 68 are the 64-byte device field, passed through ZTrim.
        Dim sDevice As String = ZTrim(Mid(sConn, 5, 64))
        Dim lCall As Long = tsapiGetNum(Left(sConn, 4))
        ' Only a connection with both an empty device and a zero call id gives "". An empty device
        ' with call 7 still gives "-7".
        If Len(sDevice) = 0 AndAlso lCall = 0 Then Return ""
        ' Example: device "201" with call id 7 gives "201-7".
        Return sDevice & "-" & lCall
    End Function

    ''' <summary>
    ''' The text of a code: "ConnectionState" names the driver state an event type gives,
    ''' "QuickState" a local connection state, and "ACS", "Failure", "Cause" and "AgentState" the
    ''' library's codes. An unknown code gives "kind-value", except for the two state kinds, which
    ''' give "".
    ''' </summary>
    Public Function tsapiGetText(ByVal sKind As String, ByVal lValue As Long) As String
        ' UCase makes the kind case-insensitive, but any fallback text keeps sKind as the caller
        ' wrote it.
        Select Case UCase(sKind)
            ' Several event types share one state, for example 56, 58 and 67 all give CLEARED.
            Case "CONNECTIONSTATE"
                Select Case lValue
                    Case 55 : Return "CONFERENCED"
                    Case 56, 58, 67 : Return "CLEARED"
                    Case 57, 64 : Return "RINGING"
                    Case 59, 65 : Return "CONNECTED"
                    Case 60 : Return "FAILED"
                    Case 61 : Return "HELD"
                    Case 62 : Return "NETWORK"
                    Case 63 : Return "DIALING"
                    Case 66 : Return "DIALTONE"
                End Select
                ' An unknown value for the two state kinds returns "" here and never reaches the
                ' fallback below.
                Return ""
            Case "QUICKSTATE"
                Select Case lValue
                    Case 255 : Return "NONE"
                    Case 0 : Return "NULL"
                    Case 1 : Return "INITIATED"
                    Case 2 : Return "ALERTING"
                    Case 3 : Return "CONNECTED"
                    Case 4 : Return "HELD"
                    Case 5 : Return "QUEUED"
                    Case 6 : Return "FAILED"
                End Select
                Return ""
            ' For this kind and the three after it, a value with no Case drops out of the outer
            ' Select to the fallback line. For example, ("Failure", 99) gives "Failure-99".
            Case "ACS"
                Select Case lValue
                    Case 0 : Return "Success"
                    Case -1 : Return "API version denied"
                    Case -2 : Return "Bad parameter"
                    Case -5 : Return "No server"
                    Case -8 : Return "No message"
                    Case -10 : Return "Bad handle"
                    Case -11 : Return "Stream failed: login refused"
                End Select
            Case "FAILURE"
                Select Case lValue
                    Case 0 : Return "Unspecified"
                    Case 12 : Return "Invalid device"
                    Case 13 : Return "Invalid connection"
                    Case 14 : Return "No license"
                    Case 22 : Return "Invalid state"
                    Case 41 : Return "Device missing"
                End Select
            Case "CAUSE"
                Select Case lValue
                    ' Cause 255 is the one code here that deliberately gives an empty text.
                    Case 255 : Return ""
                    Case 3 : Return "Busy"
                    Case 22 : Return "New call"
                    Case 28 : Return "Transfer"
                    Case 30 : Return "Conference"
                End Select
            Case "AGENTSTATE"
                Select Case lValue
                    Case 0 : Return "NOTREADY"
                    Case 1 : Return "NULL"
                    Case 2 : Return "READY"
                    Case 3 : Return "WORKNOTREADY"
                    Case 4 : Return "WORKREADY"
                End Select
        End Select
        ' An unknown kind also ends here, so ("Foo", 3) gives "Foo-3".
        Return sKind & "-" & lValue
    End Function
End Module
