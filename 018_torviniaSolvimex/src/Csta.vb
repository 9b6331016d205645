' Decodes and encodes a BER-like tag-length-value format held in strings where each character
' carries one byte, and turns the numeric codes found in it into names. ParseCsta numbers each
' incoming message and hands it to ParseAsn, which walks the elements recursively. Constructed
' tags choose a naming context and extend a key prefix. Primitive tags are decoded and stored in
' the shared dbPacket under prefix plus field name. GetCstaText supplies text for cause, reason,
' connection-state and function codes during decoding, and the two csPack overloads build single
' elements for sending.
Imports UCClient

Module Csta
    Public Const Ack0 As Integer = &H30
    Public Const DLE As Integer = &H10
    Public Const STX As Integer = &H2
    Public Const ETX As Integer = &H3

    Public Const CTI_APP As Integer = &H20
    Public Const CTI_APP3 As Integer = &H26
    Public Const CTI_LOGIN As Integer = &H0
    Public Const USER_PP As Integer = &H11
    Public Const USER_NAME As Integer = &HA
    Public Const USER_PWD As Integer = &HB

    Public Const LOGIN_REQ As Integer = &H0
    Public Const LOGIN_RESP As Integer = &H1
    Public Const LOGOFF_REQ As Integer = &H2
    Public Const AINFO As Integer = &H3

    ''' <summary>
    ''' Element tag codes. ParseAsn treats any tag with the &amp;H20 bit set as constructed and
    ''' recurses into it. So typSequence, typList, the device tags and typCSTAArgs open nested
    ''' elements, while typState, typShortInt, typDevice and typMonitorId hold plain values.
    ''' </summary>
    Public Const typState As Integer = &H1
    Public Const typShortInt As Integer = &H2
    Public Const typOString As Integer = &H4
    Public Const typLongInt As Integer = &H5
    Public Const typCustom As Integer = &H6
    Public Const typCause As Integer = &HA
    Public Const typBString As Integer = &H16
    Public Const typTime As Integer = &H17
    Public Const typString As Integer = &H18
    Public Const typSequence As Integer = &H30
    Public Const typMonitor As Integer = &H55
    Public Const typASN1_UNDEF As Integer = (-1)
    Public Const typASN1_EOC As Integer = 0
    Public Const typASN1_BOOLEAN As Integer = 1
    Public Const typASN1_INTEGER As Integer = 2
    ''' <summary>
    ''' &amp;H102 and &amp;H10A lie above the byte range, so a single tag character taken from a
    ''' byte string never equals them.
    ''' </summary>
    Public Const typASN1_NEG_INTEGER As Integer = &H102
    Public Const typASN1_BIT_STRING As Integer = 3
    Public Const typASN1_OCTET_STRING As Integer = 4
    Public Const typASN1_NULL As Integer = 5
    Public Const typASN1_OBJECT As Integer = 6
    Public Const typASN1_OBJECT_DESCRIPTOR As Integer = 7
    Public Const typASN1_EXTERNAL As Integer = 8
    Public Const typASN1_REAL As Integer = 9
    Public Const typASN1_ENUMERATED As Integer = 10
    Public Const typASN1_NEG_ENUMERATED As Integer = &H10A
    Public Const typASN1_SEQUENCE As Integer = 16
    Public Const typASN1_SET As Integer = 17
    Public Const typASN1_NUMERICSTRING As Integer = 18
    Public Const typASN1_PRINTABLESTRING As Integer = 19
    Public Const typASN1_T61STRING As Integer = 20
    Public Const typASN1_TELETEXSTRING As Integer = 20
    Public Const typASN1_VIDEOTEXSTRING As Integer = 21
    Public Const typASN1_IA5STRING As Integer = 22
    Public Const typASN1_UTCTIME As Integer = 23
    Public Const typASN1_GENERALIZEDTIME As Integer = 24
    Public Const typASN1_GRAPHICSTRING As Integer = 25
    Public Const typASN1_ISO64STRING As Integer = 26
    Public Const typASN1_VISIBLESTRING As Integer = 26
    Public Const typASN1_GENERALSTRING As Integer = 27
    Public Const typASN1_UNIVERSALSTRING As Integer = 28
    Public Const typASN1_BMPSTRING As Integer = 30
    ''' <summary>
    ''' In ParseAsn, typList opens a 'Calls.' prefix. The device tags give Caller, Called, Subject,
    ''' Redirection and Origin, typConnectionId gives Connection and typMonitorCrossRefId gives
    ''' XRef.
    ''' </summary>
    Public Const typList As Integer = &HA6
    Public Const typConnState As Integer = &H4E
    Public Const typCallingDevice As Integer = &H61
    Public Const typCalledDevice As Integer = &H62
    Public Const typSubjectDevice As Integer = &H63
    Public Const typRedirectionDevice As Integer = &H64
    Public Const typOriginatingDevice As Integer = &H65
    Public Const typConnectionId As Integer = &H6B
    Public Const typCorrelator As Integer = &H71
    Public Const typMonitorCrossRefId As Integer = &H75
    Public Const typSnapshot As Integer = &H76
    Public Const typCSTAArgs As Integer = &H7E
    ''' <summary>
    ''' ParseAsn names primitive &amp;H80 as Tel, &amp;H81 as Monitor, &amp;H82 as Id, &amp;H83 as
    ''' Reason and &amp;H8A as Agent. &amp;H87 adds no name, so its value is stored under the prefix
    ''' alone.
    ''' </summary>
    Public Const typDevice As Integer = &H80
    Public Const typMonitorId As Integer = &H81
    Public Const typCallId As Integer = &H82
    Public Const typReason As Integer = &H83
    Public Const typUnknown As Integer = &H87
    Public Const typAgent As Integer = &H8A
    Public Const typTransferInfo As Integer = &HA2

    ''' <summary>
    ''' ParseAsn does not map these codes; it decodes ConnectionState through GetCstaText, which
    ''' uses its own 0 to 6 numbering.
    ''' </summary>
    Public Const stateNull As Integer = &H0
    Public Const statePending As Integer = &H1
    Public Const stateOriginated As Integer = &H3
    Public Const stateDelivered As Integer = &H23
    Public Const stateDeliveredHeld As Integer = &H24
    Public Const stateReceived As Integer = &H32
    Public Const stateEstablished As Integer = &H33
    Public Const stateEstablishedHeld As Integer = &H34
    Public Const stateReceivedOnHold As Integer = &H42
    Public Const stateEstablishedOnHold As Integer = &H43
    Public Const stateQueued As Integer = &H53
    Public Const stateQueuedHeld As Integer = &H54
    Public Const stateBlocked As Integer = &H60
    Public Const stateFailed As Integer = &H63
    Public Const stateFailedHeld As Integer = &H64

    ''' <summary>
    ''' GetCstaText matches most of these codes to names for the Function field. Codes it does not
    ''' list come back as 'Function-' followed by the decimal number.
    ''' </summary>
    Public Const fnAltCall As Integer = &H1
    Public Const fnAnswer As Integer = &H2
    Public Const fnClearConn As Integer = &H5
    Public Const fnConference As Integer = &H6
    Public Const fnConsult As Integer = &H7
    Public Const fnDivert As Integer = &H8
    Public Const fnHold As Integer = &H9
    Public Const fnMakecall As Integer = &HA
    Public Const fnQuery As Integer = &HC
    Public Const fnReconnect As Integer = &HD
    Public Const fnRetrieve As Integer = &HE
    Public Const fnSetFeature As Integer = &HF
    Public Const fnSendDTMF As Integer = &H13
    Public Const fnEventReport As Integer = &H15
    Public Const fnTransferBlind As Integer = &H32
    Public Const fnEscape As Integer = &H33
    Public Const fnSystemStatus As Integer = &H34
    Public Const fnTransfer As Integer = &H10
    Public Const fnMonitorStart As Integer = &H47
    Public Const fnMonitorStop As Integer = &H49
    Public Const fnSnapshot As Integer = &H4A
    Public Const fnDeflect As Integer = &HDA
    Public Const fnButtonPress As Integer = &H104
    Public Const fnGetMsg As Integer = &H10B
    Public Const fnSetDisplay As Integer = &H112
    Public Const fnSetLamp As Integer = &H114
    Public Const fnGetDnd As Integer = &H134
    Public Const fnGetFwd As Integer = &H135

    ''' <summary>
    ''' Tags A0 to A4 serve both as ROSE operation kinds and as private context tags. ParseAsn uses
    ''' the rose reading only while it is in the top-level 'rose' context.
    ''' </summary>
    Public Const cstaPrivate0 As Integer = &HA0
    Public Const cstaPrivate1 As Integer = &HA1
    Public Const cstaPrivate2 As Integer = &HA2
    Public Const cstaPrivate3 As Integer = &HA3
    Public Const cstaPrivate4 As Integer = &HA4
    Public Const cstaPrivateC As Integer = &HAC
    Public Const roseData As Integer = &HA0
    Public Const roseInvoke As Integer = &HA1
    Public Const roseResponse As Integer = &HA2
    Public Const roseFailure As Integer = &HA3
    Public Const roseReject As Integer = &HA4

    ''' <summary>
    ''' In the generic context, ParseAsn turns A0 to A4 into the CallEvent, FeatureEvent,
    ''' AgentEvent, MaintEvent and SolvimexEvent contexts. The one exception is A1 directly inside
    ''' Args, which becomes Private data.
    ''' </summary>
    Public Const typCallEvent As Integer = &HA0
    Public Const typFeatureEvent As Integer = &HA1
    Public Const typAgentEvent As Integer = &HA2
    Public Const typMaintEvent As Integer = &HA3
    Public Const typSolvimexEvent As Integer = &HA4

    ''' <summary>
    ''' These are read inside the CallEvent context. The same byte values mean other events under
    ''' the feature, agent and maintenance contexts below.
    ''' </summary>
    Public Const evtConferenced As Integer = &HA1
    Public Const evtConnCleared As Integer = &HA2
    Public Const evtDelivered As Integer = &HA3
    Public Const evtDiverted As Integer = &HA4
    Public Const evtEstablished As Integer = &HA5
    Public Const evtFailed As Integer = &HA6
    Public Const evtHeld As Integer = &HA7
    Public Const evtNetwork As Integer = &HA8
    Public Const evtOriginated As Integer = &HA9
    Public Const evtQueued As Integer = &HAA
    Public Const evtRetrieved As Integer = &HAB
    Public Const evtService As Integer = &HAC
    Public Const evtTransfer As Integer = &HAD

    Public Const evtCallInfo As Integer = &HA1
    Public Const evtDND As Integer = &HA2
    Public Const evtForward As Integer = &HA3
    Public Const evtMessage As Integer = &HA4

    Public Const evtAgentBusy As Integer = &HA0
    Public Const evtAgentLoggedOn As Integer = &HA1
    Public Const evtAgentLoggedOff As Integer = &HA2
    Public Const evtAgentNotReady As Integer = &HA3
    Public Const evtAgentReady As Integer = &HA4
    Public Const evtAgentWrapup As Integer = &HA5

    Public Const evtInService As Integer = &HA0
    Public Const evtOutService As Integer = &HA1

    ''' <summary>
    ''' After an &amp;HBF tag the second byte is a sub-type, compared with evtSolvimexButton, and the
    ''' length moves to the third byte.
    ''' </summary>
    Public Const evtSolvimex As Integer = &HBF
    Public Const evtSolvimexButton As Integer = &H57

    Public Const featureVM As Integer = 0
    Public Const featureDND As Integer = 1
    Public Const featureForward As Integer = 2

    ''' <summary>
    ''' Builds a fresh dbPacket for one message, gives it a running EventNo, and parses the whole
    ''' string in the 'rose' context with an empty key prefix. The Static counter lives across calls
    ''' and is shared by every caller of this function.
    ''' </summary>
    Public Function ParseCsta(ByVal sData As String) As dbPacket
        ' The first GoTo skips the handler on entry. When a statement fails, the handler reports
        ' the error text with the method name appended, and Resume Next carries on with the
        ' following statement, so the method still returns whatever it built.
        On Error GoTo DealError : GoTo NoDealError
DealError:
        DealError(Err.Description & "  @  ParseCsta") : Resume Next
NoDealError:

        Static iCounter As Integer = 0
        Dim Packet As New dbPacket("Csta")

        iCounter += 1

        ' The reset is checked after the increment, so EventNo runs from 1 to 999 and then starts
        ' again at 1.
        If iCounter >= 1000 Then iCounter = 1

        Packet.Value("EventNo") = iCounter & ""

        Call ParseAsn(sData, "", 0, "rose", Packet)

        Return Packet
    End Function
    ''' <summary>
    ''' Walks the elements of sData in order until the string is used up. sStem is the key prefix
    ''' built from enclosing tags. sParams either names a context (rose, CallEvent, FeatureEvent,
    ''' AgentEvent, MaintEvent, SolvimexEvent) or holds a comma list of field names that unnamed
    ''' primitives take in turn. sParams and sStem are local copies changed inside the loop, so a
    ''' change made for one element also applies to its later siblings, while nested calls get their
    ''' own copies.
    ''' </summary>
    Public Sub ParseAsn(ByVal sData As String, ByVal sStem As String, ByVal iLevel As Integer, ByVal sParams As String, ByVal Packet As dbPacket)
        ' A failing statement inside the loop is reported and skipped, so a damaged element can
        ' leave a field unset while the rest of the message is still parsed.
        On Error GoTo DealError : GoTo NoDealError
DealError:
        DealError(Err.Description & "  @  ParseAsn") : Resume Next
NoDealError:

        Dim iType As Integer
        ' Holds the element length, and later the decoded integer, which is built up as a '&h…'
        ' string and converted back on each assignment.
        Dim sLen As Long
        Dim sValue As String
        Dim sName As String = ""
        Dim sTag As String
        ' The value finally stored: text, a Date or a number, depending on which decoding branch
        ' ran.
        Dim sData2 As Object = ""
        ' Counts primitive elements seen in this call; it supplies the p0, p1, … names once the
        ' field list runs out.
        Dim index As Integer
        Dim iMonitorType As Integer
        While Len(sData) <> 0
            iType = AscW(Left$(sData, 1))
            ' The appended null character keeps AscW from getting an empty string when only the
            ' tag is left, so the length then reads as 0.
            sLen = AscW(Mid$(sData, 2, 1) & vbNullChar)
            ' The sub-type is kept in iMonitorType for the SolvimexEvent match further down.
            If iType = evtSolvimex Then
                iMonitorType = sLen
                sLen = AscW(Mid$(sData, 3, 1))
                sValue = Mid$(sData, 4, sLen)
                sData = Mid$(sData, sLen + 4)
            ElseIf sLen = &H81 Then
                sLen = AscW(Mid$(sData, 3, 1))
                sValue = Mid$(sData, 4, sLen)
                sData = Mid$(sData, sLen + 4)
            ElseIf sLen = &H82 Then
                sLen = AscW(Mid$(sData, 3, 1))
                sLen = sLen * &H100 + AscW(Mid$(sData, 4, 1))
                sValue = Mid$(sData, 5, sLen)
                sData = Mid$(sData, sLen + 5)
            Else
                sValue = Mid$(sData, 3, sLen)
                sData = Mid$(sData, sLen + 3)
            End If
            ' Any tag with the &H20 bit set, such as &H30 or &HA1, is treated as constructed. Its
            ' value is parsed again one level down, with the key prefix extended by sTag.
            If iType And CTI_APP Then
                sTag = ""
                ' In the top-level rose context, A1 sets the field list for an invoke, and A2 to
                ' A4 mark the packet as a Response with its outcome. Any other tag leaves sParams
                ' empty. Since sParams is no longer 'rose' afterwards, later top-level siblings go
                ' through the generic branch.
                If sParams = "rose" Then
                    sParams = ""
                    Select Case iType
                        Case &HA1
                            sParams = "IncidentNo,Function,xx,yy,zz"
                        Case &HA2
                            Packet.Value("Event") = "Response"
                            Packet.Value("Outcome") = "Success"
                            sParams = "InvokeId,Function"
                        Case &HA3
                            Packet.Value("Event") = "Response"
                            Packet.Value("Outcome") = "Failure"
                            sParams = "InvokeId,Error"
                        Case &HA4
                            Packet.Value("Event") = "Response"
                            Packet.Value("Outcome") = "Reject"
                            sParams = "InvokeId,Function"
                    End Select
                ElseIf sParams = "SolvimexEvent" Then
                    sParams = "Param1,Param2,Param3"
                    ' The '@@@' test guards the naming, so the first event tag to set Event wins
                    ' over any met later in the same message.
                    If Packet.Value("Event", "@@@") = "@@@" Then
                        Select Case CStr(iType) & "-" & CStr(iMonitorType)
                            Case CStr(evtSolvimex) & "-" & CStr(evtSolvimexButton)
                                Packet.Value("Event") = "ButtonPress"
                                sParams = "Button,Type"
                            ' Other private events are named from the tag number, e.g. &HA5 gives
                            ' PrivateEvent165. SubEvent takes the code of the value's first
                            ' character.
                            Case Else
                                If Len(Packet.Value("Event")) = 0 Then
                                    Packet.Value("Event") = "PrivateEvent" & CStr(iType)
                                    Packet.Value("SubEvent") = AscW(Left$(sValue, 1))
                                End If
                        End Select
                    End If
                ElseIf sParams = "CallEvent" Then
                    sParams = ""
                    If Packet.Value("Event", "@@@") = "@@@" Then
                        Select Case iType
                            Case &HA1
                                Packet.Value("Event") = "CONFERENCED"
                            Case &HA2
                                Packet.Value("Event") = "Cleared"
                            Case &HA3
                                Packet.Value("Event") = "RINGING"
                            Case &HA4
                                Packet.Value("Event") = "Diverted"
                            Case &HA5
                                Packet.Value("Event") = "CONNECTED"
                            Case &HA6
                                Packet.Value("Event") = "DISCONNECTED"
                            Case &HA7
                                Packet.Value("Event") = "HELD"
                            Case &HA8
                                Packet.Value("Event") = "NETWORK"
                            Case &HA9
                                Packet.Value("Event") = "DIALING"
                            Case &HAA
                                Packet.Value("Event") = "Queued"
                            Case &HAB
                                Packet.Value("Event") = "Retrieved"
                            Case &HAC
                                Packet.Value("Event") = "DIALTONE"
                            Case &HAD
                                Packet.Value("Event") = "Transferred"
                            Case evtSolvimex
                                Packet.Value("Event") = "Solvimex"
                            Case Else
                                If Len(Packet.Value("Event")) = 0 Then Packet.Value("Event") = "CallEvent" & CStr(iType)
                        End Select
                    End If
                ElseIf sParams = "FeatureEvent" Then
                    sParams = ""
                    If Packet.Value("Event", "@@@") = "@@@" Then
                        Select Case iType
                            Case &HA1
                                Packet.Value("Event") = "CallInfo"
                            Case &HA2
                                Packet.Value("Event") = "DND"
                            Case &HA3
                                Packet.Value("Event") = "Forward"
                                sParams = "ForwardTo"
                            Case &HA4
                                Packet.Value("Event") = "Message"
                            Case Else
                                If Len(Packet.Value("Event")) = 0 Then Packet.Value("Event") = "FeatureEvent" & CStr(iType)
                        End Select
                    End If
                ElseIf sParams = "AgentEvent" Then
                    sParams = ""
                    If Packet.Value("Event", "@@@") = "@@@" Then
                        Select Case iType
                            Case &HA0
                                Packet.Value("Event") = "AgentState"
                                Packet.Value("State") = "BUSY"
                            Case &HA1
                                Packet.Value("Event") = "AgentState"
                                Packet.Value("State") = "AVAILABLE"
                                Packet.Value("Reason") = "LoggedIn"
                            Case &HA2
                                Packet.Value("Event") = "AgentState"
                                Packet.Value("State") = "LOGGEDOUT"
                            Case &HA3
                                Packet.Value("Event") = "AgentState"
                                Packet.Value("State") = "BREAK"
                                sParams = "Agent"
                            Case &HA4
                                Packet.Value("Event") = "AgentState"
                                Packet.Value("State") = "AVAILABLE"
                                Packet.Value("Reason") = "Normal"
                                sParams = "Agent"
                            Case &HA5
                                Packet.Value("Event") = "AgentState"
                                Packet.Value("State") = "WRAPUP"
                            Case Else
                                If Len(Packet.Value("Event")) = 0 Then Packet.Value("Event") = "AgentState" : Packet.Value("State") = "Unknown"
                        End Select
                    End If
                ElseIf sParams = "MaintEvent" Then
                    sParams = ""
                    If Packet.Value("Event", "@@@") = "@@@" Then
                        Select Case iType
                            Case &HA0
                                Packet.Value("Event") = "InService"
                            Case &HA1
                                Packet.Value("Event") = "OutService"
                            Case Else
                                If Len(Packet.Value("Event")) = 0 Then Packet.Value("Event") = "MaintEvent" & CStr(iType)
                        End Select
                    End If
                Else
                    ' Generic context. The first five tags switch to an event context, while the
                    ' other tags only extend the key prefix.
                    Select Case iType
                        Case &HA0
                            sParams = "CallEvent"
                        Case &HA1
                            ' A1 directly under Args switches the prefix to Private and names the
                            ' next value Data, which is stored as hex. The prefix change also
                            ' holds for the following siblings.
                            If sStem = "Args" Then
                                sStem = "Private"
                                sParams = "Data"
                            Else
                                sParams = "FeatureEvent"
                            End If
                        Case &HA2
                            sParams = "AgentEvent"
                        Case &HA3
                            sParams = "MaintEvent"
                        Case &HA4
                            sParams = "SolvimexEvent"
                        Case &HA6
                            sTag = "Calls."
                        Case &H61
                            sTag = "Caller"
                        Case &H62
                            sTag = "Called"
                        Case &H63
                            sTag = "Subject"
                        Case &H64
                            sTag = "Redirection"
                        Case &H65
                            sTag = "Origin"
                        Case &H6B
                            sTag = "Connection"
                        Case &H75
                            sTag = "XRef"
                        ' A snapshot tag, like &H30 below, adds nothing to the prefix, so its
                        ' contents are stored as if they sat one level up.
                        Case &H76
                        Case &H7E
                            sTag = "Args"
                        ' The sub-type character was already taken off when the length was read.
                        Case evtSolvimex
                            sTag = ""
                        Case &H71
                            sTag = "Private"
                        Case &H30
                        ' Any other constructed tag adds its hex code and a dot, e.g. &HA7 gives
                        ' 'A7.', and a Tel inside it becomes 'A7.Tel'.
                        Case Else
                            sTag = Hex(iType) & "."
                    End Select
                End If
                ' Nested keys are joined without separators, so Caller followed by Tel gives
                ' CallerTel.
                Call ParseAsn(sValue, sStem & sTag, iLevel + 1, sParams, Packet)
            Else
                ' Primitive element: a fixed tag names the field; otherwise the next name is taken
                ' from the comma list in sParams.
                Select Case iType
                    ' ConnectionState and Reason are forced to type 2, so they go through the
                    ' integer decoding below whatever their tag bits are.
                    Case &H4E
                        sName = "ConnectionState"
                        iType = 2
                    Case &H80
                        sName = "Tel"
                    Case &H81
                        sName = "Monitor"
                    Case &H83
                        sName = "Reason"
                        iType = 2
                    Case &H82
                        sName = "Id"
                    Case &H87
                        sName = ""
                    Case &H8A
                        sName = "Agent"
                    Case &H17
                        sName = "Time"
                    Case &H55
                        sName = "Monitor"
                    Case &HA
                        sName = "Cause"
                    Case &H1
                        sName = "State"
                    ' An object identifier is stored as hex under Definition, and it makes the
                    ' next unnamed value be called Value.
                    Case 6
                        sName = "Definition"
                        sParams = "Value"
                    ' Takes the first name off the list: with 'InvokeId,Function' the first value
                    ' is named InvokeId and the list becomes 'Function'. When the list is empty,
                    ' the name becomes p plus the element count, e.g. p2.
                    Case Else
                        sName = Left$(sParams, InStr(sParams & ",", ",") - 1)
                        sParams = Mid$(sParams, InStr(sParams & ",", ",") + 1)
                        If Len(sName) = 0 Then sName = "p" & CStr(index)
                        ' Button is decoded as an integer and ForwardTo as text, whatever tag they
                        ' arrived with; 24 has low nibble 8, which falls to the text branch.
                        If sName = "Button" Then iType = 5
                        If sName = "ForwardTo" Then iType = 24
                End Select
                index += 1
                ' Agent values from the &H8A tag are kept as raw text; the 'A' is added further
                ' down.
                If iType = &H8A Then
                    sData2 = sValue
                Else
                    ' The low four bits of the tag choose the decoding: 1, 2, 5 and &HA as
                    ' unsigned big-endian integers, 6 as hex, anything else as text. So &H81
                    ' Monitor and &H82 Id decode as numbers, while &H80 Tel and &H87 decode as
                    ' text.
                    Select Case iType And &HF
                        Case 1, 2, 5, &HA
                            sLen = 0
                            ' Only the first four bytes are used. Each step appends two hex digits
                            ' to the running value, so bytes &H01 &H2C give '&h001' = 1 and then
                            ' '&h12C' = 300.
                            sValue = Left$(sValue, 4)
                            While Len(sValue) <> 0
                                sLen = "&h" & Hex(sLen) & Right$("0" & Hex(AscW(sValue)), 2)
                                sValue = Mid$(sValue, 2)
                            End While
                            Select Case sName
                                ' These fields keep the raw number in the first free slot of Num,
                                ' Num2 … Num10 under the current prefix, then store their text
                                ' from GetCstaText. A cause of 48 stores CauseNum = 48 and Cause =
                                ' NormalClearing. iType serves as the loop counter here and below,
                                ' since the tag is no longer needed.
                                Case "Cause", "Reason", "ConnectionState", "Function"
                                    For iType = 1 To 10
                                        If Not Packet.HasValue(sStem & sName & "Num" & IIf(iType = 1, "", iType)) Then
                                            Packet.Value(sStem & sName & "Num" & IIf(iType = 1, "", iType), True) = sLen & ""
                                            Exit For
                                        End If
                                    Next
                                    sData2 = Csta.GetCstaText(sName, CInt(sLen))
                                Case "State"
                                    ' State becomes On for any nonzero value and Off for zero.
                                    sData2 = IIf(sLen <> 0, "On", "Off")
                                Case Else
                                    sData2 = sLen
                            End Select
                        Case 6
                            ' Object identifiers are kept as hex text, trimmed at both ends.
                            sData2 = Trim(Common.GetHex(sValue))
                        Case Else
                            If sName = "Time" And Len(sValue) > 0 Then
                                ' The value is read as YYMMDDhhmmss and reordered to
                                ' day/month/year. It is parsed with a fixed format, so the
                                ' result does not depend on the machine's date settings.
                                sData2 = DateTime.ParseExact(Mid$(sValue, 5, 2) & "/" & Mid$(sValue, 3, 2) & "/" & Left$(sValue, 2) & " " & Mid$(sValue, 7, 2) & ":" & Mid$(sValue, 9, 2) & ":" & Mid$(sValue, 11, 2), "dd/MM/yy HH:mm:ss", Globalization.CultureInfo.InvariantCulture)
                            ElseIf sName = "Tel" Then
                                sData2 = sValue
                            ElseIf sName = "Data" Then
                                sData2 = Common.GetHex(sValue)
                            Else
                                sData2 = sValue
                            End If
                    End Select
                End If
                ' Every Agent value, whether from the &H8A tag or from a field list, is stored
                ' with an A in front.
                If sName = "Agent" Then sData2 = "A" & sData2
                sName = sStem & sName
                ' Stores the value under the first free key of Name, Name2 … Name10, so repeated
                ' fields in one message do not overwrite each other. An eleventh occurrence is
                ' dropped. A key counts as free when the '#' read returns '#'.
                For iType = 1 To 10
                    sTag = sName & IIf(iType = 1, "", iType)
                    If Packet.Value(sTag, "#") & "" = "#" Then
                        ' For any name ending in Tel, the full raw value also goes under prefix
                        ' plus Device with the same suffix, and only the text before the first
                        ' colon is kept as Tel. For example, '201:xyz' gives CallerDevice
                        ' '201:xyz' and CallerTel '201'.
                        If Right(sName, 3) = "Tel" Then
                            Packet.Value(sStem & "Device" & IIf(iType = 1, "", iType), True) = sValue
                            sData2 = Left$(sValue, InStr(sValue & ":", ":") - 1)
                        End If

                        Packet.Value(sTag, True) = sData2
                        Exit For
                    End If
                Next
            End If
        End While
    End Sub
    ''' <summary>
    ''' Wraps sValue as one element: tag character, length character, value. For example,
    ''' csPack(&amp;H80, "201") gives &amp;H80 &amp;H03 followed by "201". The length is always one
    ''' short-form character, so the &amp;H81 and &amp;H82 forms that ParseAsn reads are not
    ''' produced here.
    ''' </summary>
    Public Function csPack(ByVal iType As Integer, ByVal sValue As String, Optional ByVal minsize As Integer = 0) As String
        On Error GoTo DealError : GoTo NoDealError
DealError:
        DealError(Err.Description & "  @  csPack") : Resume Next
NoDealError:

        Dim iLen As Integer = Len(sValue)

        Return ChrW(iType) & ChrW(iLen) & sValue

    End Function
    ''' <summary>
    ''' Encodes an integer as a tag, a one-character length and big-endian bytes. typCallId always
    ''' uses 4 bytes and typShortInt always uses 1, overriding the argument, and a size of 0 means
    ''' 1.
    ''' </summary>
    Public Function csPack(ByVal iType As Integer, ByVal iValue As Long, Optional ByVal minsize As Integer = 0) As String
        On Error GoTo DealError : GoTo NoDealError
DealError:
        DealError(Err.Description & "  @  csPack") : Resume Next
NoDealError:

        Dim sValue As String = ""
        Dim iLower As Long
        Dim iUpper As Long
        iLower = iValue
        If iType = Csta.typCallId Then
            minsize = 4
        ElseIf iType = Csta.typShortInt Then
            minsize = 1
        End If
        If minsize = 0 Then minsize = 1
        ' Bytes are taken from the low end and put in front until minsize bytes exist, so minsize
        ' sets the width. 300 with size 2 gives &H01 &H2C, and call id 5 gives &H82 &H04 &H00 &H00
        ' &H00 &H05.
        While Len(sValue) < minsize
            iUpper = Int(iLower / &H100)
            sValue = ChrW(iLower - iUpper * &H100) & sValue
            ' Int rounds down, so a negative value reaches -1 and is padded with &HFF up to the
            ' size, plus one &HFF more if the top byte would read as positive. -1 packs as the
            ' single byte &HFF and -300 with a size of 2 as &HFE &HD4.
            iLower = iUpper
        End While
        If iValue < 0 And AscW(sValue) < &H80 Then sValue = ChrW(&HFF) & sValue

        ' The length counts the extra leading &HFF byte when one was added.
        iLower = Len(sValue)

        Return ChrW(iType) & ChrW(iLower) & sValue

    End Function
    ''' <summary>
    ''' Maps a decoded number to a name for the field given in sType, matched without regard to
    ''' case. ParseAsn calls it with Cause, Reason, ConnectionState and Function.
    ''' </summary>
    Public Function GetCstaText(ByVal sType As String, ByVal iValue As Integer) As Object
        On Error GoTo DealError : GoTo NoDealError
DealError:
        DealError(Err.Description & "  @  GetCause") : Resume Next
NoDealError:

        Select Case UCase(sType)
            Case "CONNECTIONSTATE"
                Select Case iValue
                    Case 0
                        Return "Idle"
                    Case 1
                        Return "Dialtone"
                    Case 2
                        Return "Ringing"
                    Case 3
                        Return "Connected"
                    Case 4
                        Return "Held"
                    Case 5
                        Return "Queuing"
                    Case 6
                        Return "Failed"
                End Select
            Case "REASON"
                Select Case iValue
                    Case 1
                        Return "Generic"
                    Case 2
                        Return "ServiceBusy"
                    Case 3
                        Return "ResourceBusy"
                    Case 4
                        Return "ResourceOutOfService"
                    Case 5
                        Return "NetworkBusy"
                    Case 6
                        Return "NetworkOutOfService"
                    Case 7
                        Return "OverallMonitorLimitExceeded"
                    Case 8
                        Return "ConferenceMemberLimitExceeded"
                End Select
            Case "FUNCTION"
                Select Case iValue
                    Case fnAltCall
                        Return "Alternate"
                    Case fnAnswer
                        Return "Answer"
                    Case fnClearConn
                        Return "ClearConn"
                    Case fnConference
                        Return "Conference"
                    Case fnConsult
                        Return "Consult"
                    Case fnDivert
                        Return "Divert"
                    Case fnHold
                        Return "Hold"
                    Case fnMakecall
                        Return "MakeCall"
                    Case fnQuery
                        Return "Query"
                    Case fnReconnect
                        Return "Reconnect"
                    Case fnRetrieve
                        Return "Retrieve"
                    Case fnSetFeature
                        Return "SetFeature"
                    Case fnSendDTMF
                        Return "SendDtmf"
                    Case fnEventReport
                        Return "EventReport"
                    Case fnTransferBlind
                        Return "TransferBlind"
                    Case fnTransfer
                        Return "Transfer"
                    Case fnMonitorStart
                        Return "MonitorStart"
                    Case fnMonitorStop
                        Return "MonitorStop"
                    Case fnSnapshot
                        Return "Snapshot"
                    Case fnDeflect
                        Return "Deflect"
                    Case fnSetDisplay
                        Return "SetDisplay"
                    Case fnGetDnd
                        Return "GetDnd"
                    Case fnGetFwd
                        Return "GetFwd"
                End Select
            Case "CAUSE"
                Select Case iValue
                    Case 9
                        Return "CallForward"
                    ' Cause 250 gives empty text, so the stored Cause is blank while CauseNum
                    ' still holds 250.
                    Case 250
                        Return ""
                    ' ParseAsn decodes one byte as unsigned, so &HFF arrives here as 255 and gets
                    ' the same text as -1.
                    Case -1, 255
                        Return "NormalClearing" '普通情况
                    Case 15
                        Return "BadDestination"
                    Case 40
                        Return "NetworkSignal"
                    Case 46
                        Return "Conference"
                    Case 8
                        Return "CallForward"
                    Case 0
                        Return "All"
                    Case 16
                        Return "Busy"
                    ' This case returns nothing, so 17 ends up as 'Cause-17' from the fallback at
                    ' the end.
                    Case 17
                    Case 1
                        Return "ActiveMonitor"
                    Case 2
                        Return "Alternate"
                    Case 35
                        Return "Blocked"
                    Case 3
                        Return "Busy"
                    Case 4
                        Return "CallBack"
                    Case 11
                        Return "CallPickup"
                    Case 12
                        Return "CampOn"
                    Case 37
                        Return "Consultation"
                    Case 63
                        Return "Conference"
                    Case 13
                        Return "DestNotObtainable"
                    Case 38
                        Return "Distributed"
                    Case 14
                        Return "DoNotDisturb"
                    Case 42
                        Return "EnteringDistribution"
                    Case 68
                        Return "Intrude"
                    Case 44
                        Return "MakeCall"
                    Case 22
                        Return "NewCall"
                    Case 23
                        Return "NoAvailableAgents"
                    Case 48
                        Return "NormalClearing"
                    Case 50
                        Return "NumberChanged"
                    Case 26
                        Return "Overflow"
                    Case 24
                        Return "Override"
                    Case 25
                        Return "Park"
                    Case 27
                        Return "Recall"
                    Case 28
                        Return "Redirected"
                    Case 29
                        Return "ReorderTone"
                    Case 31
                        Return "SilentMonitor"
                    Case 52
                        Return "SingleStepTransfer"
                    Case 32
                        Return "Transfer"
                    Case 33
                        Return "TrunksBusy"
                    Case 36
                        Return "Consultation"
                    Case 78
                        Return "Normal"
                End Select
        End Select

        ' Fallback for any type or number not matched above, keeping sType as passed:
        ' GetCstaText("Reason", 9) gives 'Reason-9'.
        Return sType & "-" & CStr(iValue)

    End Function
End Module
