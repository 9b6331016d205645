' Decodes CSTA call-control messages held as tag-length-value strings (ASN.1 BER style, one byte
' per character) into named entries on a UCClient.dbPacket, and packs single elements for sending.
' ParseCsta numbers each packet, chooses by command code and hands the body to ParseAsn in "rose"
' mode. ParseAsn walks the elements and recurses into constructed ones, carrying a key stem and a
' mode or comma list of names that decides what each primitive value is called. GetCstaText turns
' numeric codes into words, and csPack builds tag, length and content in the opposite direction.
' The only state kept between calls is the event counter inside ParseCsta; Option Strict Off
' matters because ParseAsn builds numbers as "&h..." strings and lets them convert implicitly to
' Long and then to Int32.
Option Strict Off
Option Explicit On

Module Csta

    Public Const Ack0 As Int32 = &H30
    Public Const DLE = &H10
    Public Const STX = &H2
    Public Const ETX = &H3

    Public Const UseCsta3 = True

    ''' <summary>
    ''' Version-3 login tags; ParseCsta accepts LOGIN_RESP3, LOGOFF_REQ3 and LOGIN_FAIL3 as command
    ''' codes.
    ''' </summary>
    Public Const CTI_APP3 As Int32 = &H26
    Public Const LOGIN_REQ3 As Int32 = &H60
    Public Const LOGIN_RESP3 As Int32 = &H61
    Public Const LOGOFF_REQ3 As Int32 = &H62
    Public Const LOGIN_DATA3 As Int32 = &H63
    Public Const LOGIN_FAIL3 As Int32 = &H64
    ''' <summary>
    ''' CTI_DATA3 has the same value as roseFailure (0xA3), so ParseCsta handles it in the ROSE
    ''' response arm.
    ''' </summary>
    Public Const CTI_DATA3 As Int32 = &HA3

    ''' <summary>
    ''' ParseAsn also uses CTI_APP as a bit mask: any tag with bit 0x20 set is parsed as a
    ''' constructed element.
    ''' </summary>
    Public Const CTI_APP As Int32 = &H20
    Public Const USER_PP As Int32 = &H11
    Public Const USER_NAME As Int32 = &HA
    Public Const USER_PWD As Int32 = &HB

    ''' <summary>
    ''' Command codes of the older framing; ParseCsta dispatches on LOGIN_RESP, LOGOFF_REQ and
    ''' CTI_DATA.
    ''' </summary>
    Public Const LOGIN_REQ As Int32 = 0
    Public Const LOGIN_RESP As Int32 = 1
    Public Const LOGOFF_REQ As Int32 = 2
    Public Const CTI_DATA As Int32 = 3

    '--- Base Type Descriptors
    Public Const typState = 1 'h01
    ''' <summary>
    ''' ParseAsn picks a primitive's decoder from the low four bits of its tag: 1, 2 and 5 are
    ''' integers, 3 and 6 hex, 10 enumerated, and anything else is text.
    ''' </summary>
    Public Const typShortInt = 2 'h02
    Public Const typBitMask = 3 'h03
    Public Const typOString = 4 'h04
    Public Const typLongInt = 5 'h05
    Public Const typCustom = 6 'h06
    '--   1-20 RESERVED
    Public Const typBString = 22 'H16,    define type as composed of BIT flags 
    '    to allow filtering bfilt(xx) usable as
    '    flag & field index
    Public Const typTime = 23 'H17
    ''' <summary>
    ''' These coincide with ASN.1 tags 22 to 24; ParseAsn stores tag 22 as Text and tag 23 as Time.
    ''' </summary>
    Public Const typString = 24 'H18
    '--   30-47 RESERVED
    Public Const typSequence = 48
    '--  50-100 RESERVED
    Public Const typMonitor = 85 'H55
    '--            1-10 basic types

    'Abstract Syntax Notation Types (ASN.1)
    Public Const typASN1_UNDEF = -1    'Undefined
    ''' <summary>
    ''' ASN.1 universal tag numbers. T61 and Teletex share 20, and ISO 646 and Visible share 26, so
    ''' either name matches the same tag.
    ''' </summary>
    Public Const typASN1_EOC = 0    'End of Constructor
    Public Const typASN1_BOOLEAN = 1    'Boolean
    Public Const typASN1_INTEGER = 2    'Integer
    Public Const typASN1_NEG_INTEGER = 258   'H102 
    Public Const typASN1_BIT_STRING = 3    'Bit String
    Public Const typASN1_OCTET_STRING = 4    'Octet String
    Public Const typASN1_NULL = 5    'Null
    Public Const typASN1_OBJECT = 6    'Object
    Public Const typASN1_OBJECT_DESCRIPTOR = 7    'Object Descriptor
    Public Const typASN1_EXTERNAL = 8    'External
    Public Const typASN1_REAL = 9    'Real
    Public Const typASN1_ENUMERATED = 10   'Enumerated
    Public Const typASN1_NEG_ENUMERATED = 266  'H10a (NEGATIVE ENUMERATED)
    Public Const typASN1_SEQUENCE = 16   'Sequence(of)
    Public Const typASN1_SET = 17   'Set(of)
    Public Const typASN1_NUMERICSTRING = 18   'Numeric String
    Public Const typASN1_PRINTABLESTRING = 19   'Printable String
    Public Const typASN1_T61STRING = 20   'T61 String
    Public Const typASN1_TELETEXSTRING = 20   'Teletex String
    Public Const typASN1_VIDEOTEXSTRING = 21   'Videotex String
    Public Const typASN1_IA5STRING = 22   'IA5 String
    Public Const typASN1_UTCTIME = 23   'UTC Time
    Public Const typASN1_GENERALIZEDTIME = 24   'Generalized Time
    Public Const typASN1_GRAPHICSTRING = 25   'Graphic String
    Public Const typASN1_ISO64STRING = 26   'ISO 646  String (inc US-ASCII)
    Public Const typASN1_VISIBLESTRING = 26   'Visible String
    Public Const typASN1_GENERALSTRING = 27   'General String
    Public Const typASN1_UNIVERSALSTRING = 28   'Universal String
    Public Const typASN1_BMPSTRING = 30   'Basic Multilingual Plane String

    '--            30-100 Constructed and Private types

    Public Const typList = &HA6  'SCSP private constructor

    ''' <summary>
    ''' Context tags for call elements. Those with bit 0x20 set (0x4E excepted) are parsed as
    ''' constructed and get key stems such as Caller or Called, while 0x80 to 0x8A are read as plain
    ''' values.
    ''' </summary>
    Public Const typConnState = &H4E 'H4E,
    Public Const typCallingDevice = &H61 'H61,
    Public Const typCalledDevice = &H62 'H62,
    Public Const typSubjectDevice = &H63 'H63,
    Public Const typRedirectionDevice = &H64 'H64,
    Public Const typOriginatingDevice = &H65 'H65,
    Public Const typAssociatedDevice = &H66 'H66,
    Public Const typNetworkCallingDevice = &H67 'H67,
    Public Const typConnectionId = &H6B 'H6b,
    Public Const typCorrelator = &H71 'H71,
    Public Const typMonitorCrossRefId = &H75 'H75,
    Public Const typSnapshot = &H76 'H76,
    Public Const typCSTAArgs = &H7E 'h7e
    Public Const typDevice = &H80 'H80, 
    Public Const typMonitorId = &H81 'H81,
    Public Const typCallId = &H82 'H82,
    Public Const typReason = &H83 'H83,
    Public Const typUnknown = &H87 'H87, 
    Public Const typAgent = &H8A 'H8a, 
    Public Const typTransferInfo = &HA2 'HA2

    'Connection States
    Public Const stateNull = &H0 '0
    ''' <summary>
    ''' GetCstaText names connection states from its own 0 to 6 table, not from these codes.
    ''' </summary>
    Public Const statePending = &H1 '1
    Public Const stateOriginated = &H3 '3
    Public Const stateDelivered = &H23 '35
    Public Const stateDeliveredHeld = &H24 '36
    Public Const stateReceived = &H32 '50
    Public Const stateEstablished = &H33 '51
    Public Const stateEstablishedHeld = &H34 '52
    Public Const stateReceivedOnHold = &H42 '66
    Public Const stateEstablishedOnHold = &H43 '67
    Public Const stateQueued = &H53 ' 83
    Public Const stateQueuedHeld = &H54 ' 84
    Public Const stateBlocked = &H60 ' 96
    Public Const stateFailed = &H63 ' 99
    Public Const stateFailedHeld = &H64 '100

    ''' <summary>
    ''' The same values appear in the FORWARDENUM table of GetCstaText.
    ''' </summary>
    Public Const forwardImmInt = 7 '(0x07,"ForwardImmInt"),
    Public Const forwardImmExt = 8 '(0x08,"ForwardImmExt"),
    Public Const forwardDndInt = 10 '(0x0A,"ForwardDndInt"),
    Public Const forwardDndExt = 11 '(0x0B,"ForwardDndExt");

    ''' <summary>
    ''' Function codes that the FUNCTION table of GetCstaText turns into names for a response, e.g.
    ''' 10 gives MakeCall.
    ''' </summary>
    Public Const fnAltCall = 1
    Public Const fnAnswer = 2
    Public Const fnClearConn = 5
    Public Const fnConference = 6
    Public Const fnConsult = 7
    Public Const fnDivert = 8
    Public Const fnHold = 9
    Public Const fnMakecall = 10
    Public Const fnQuery = 12
    Public Const fnReconnect = 13
    Public Const fnRetrieve = 14
    Public Const fnSetFeature = 15
    Public Const fnSendDTMF = 19
    Public Const fnEventReport = 21
    Public Const fnTransferBlind = 50
    Public Const fnTransfer = 16 'Csta3: fnTransferCall= 16
    Public Const fnMonitorStart = 71
    Public Const fnMonitorStop = 73
    Public Const fnSnapshot = 74

    ''' <summary>
    ''' In decimal these are the FUNCTION table entries, e.g. fnDeflect 0xDA is 218 and fnSetDisplay
    ''' 0x112 is 274.
    ''' </summary>
    Public Const fnGetSwitchingFunctionDevices = &HCC
    Public Const fnRequestStatus = &HD2
    Public Const fnDeflect = &HDA
    Public Const fnGenerateDigits = &HE8
    Public Const fnButtonPress = &H104
    Public Const fnGetMsg = &H10B
    Public Const fnSetDisplay = &H112
    Public Const fnSetLamp = &H114
    Public Const fnGetAgent = &H130
    Public Const fnGetDnd = &H134
    Public Const fnGetFwd = &H135
    Public Const fnSetAgentState = &H138
    Public Const fnSetDnd = &H13C
    Public Const fnSetForward = &H13D

    ''' <summary>
    ''' 0xA0 to 0xA4 recur as ROSE kinds, typCallEvent, agent events and maintenance events;
    ''' ParseAsn reads the meaning from the mode it is in at that depth.
    ''' </summary>
    Public Const cstaPrivate0 = &HA0 '160
    Public Const cstaPrivate1 = &HA1 '161
    Public Const cstaPrivate2 = &HA2 '162
    Public Const cstaPrivate3 = &HA3 '163
    Public Const cstaPrivate4 = &HA4 '164
    Public Const cstaPrivateC = &HAC '172
    '
    Public Const roseData = &HA0 '160
    ''' <summary>
    ''' In "rose" mode ParseAsn turns these kinds into Event and Outcome values and into the names
    ''' given to the first values inside.
    ''' </summary>
    Public Const roseInvoke = &HA1 '161
    Public Const roseResponse = &HA2 '162
    Public Const roseFailure = &HA3 '163
    Public Const roseReject = &HA4 '164

    ''' <summary>
    ''' Group tags; typMaintEvent 0xA5 switches ParseAsn into its MaintEvent mode.
    ''' </summary>
    Public Const typCallEvent = &HA0
    Public Const typAgentEvent = &HA2
    Public Const typFeatureEvent = &HA4
    Public Const typMaintEvent = &HA5


    'CSTA Call Event Types
    Public Const evtCharging = &HA1
    ''' <summary>
    ''' Tags mapped to Event names in the CallEvent mode of ParseAsn; evtCharging gives Event
    ''' Private with Private\Event set to Charging.
    ''' </summary>
    Public Const evtConferenced = &HA2
    Public Const evtConnCleared = &HA3
    Public Const evtDelivered = &HA4
    Public Const evtDiverted = &HA6
    Public Const evtEstablished = &HA7
    Public Const evtFailed = &HA8
    Public Const evtHeld = &HA9
    Public Const evtNetworkCaps = &HAA
    Public Const evtNetwork = &HAB
    Public Const evtOriginated = &HAD
    Public Const evtQueued = &HAE
    Public Const evtRetrieved = &HAF
    Public Const evtService = &HB0
    Public Const evtTransfer = &HB1

    'CSTA Agent Event Types
    Public Const evtAgentBusy = &HA0
    ''' <summary>
    ''' In the FeatureEvent mode ParseAsn maps 0xA0 to 0xA5 to Event AgentState with a State value.
    ''' </summary>
    Public Const evtAgentLoggedOn = &HA1
    Public Const evtAgentLoggedOff = &HA2
    Public Const evtAgentNotReady = &HA3
    Public Const evtAgentReady = &HA4
    Public Const evtAgentWrapup = &HA5

    'CSTA Feature Event Types
    Public Const evtFeatureAutoAnswer = &HA6
    ''' <summary>
    ''' Feature events 0xA6 to 0xAD are handled in that same FeatureEvent branch.
    ''' </summary>
    Public Const evtFeatureAutoWork = &HA7
    Public Const evtFeatureCallback = &HA8
    Public Const evtFeatureCallbackMessage = &HA9
    Public Const evtFeatureCallerId = &HAA
    Public Const evtFeatureDND = &HAB
    Public Const evtFeatureForward = &HAC
    Public Const evtFeatureRouting = &HAD

    'CSTA Maint Event Types
    Public Const evtInService = &HA0
    Public Const evtOutService = &HA2
    'CSTA Private Event Types
    Public Const evtSolvimex = &HBF
    ''' <summary>
    ''' 0xBF is read as a two-byte tag; its second byte is compared with evtSolvimexButton to
    ''' recognise a button press.
    ''' </summary>
    Public Const evtSolvimexButton = &H57
    'Generic Event Types
    Public Const evtEventReport = 21        'h15
    ''' <summary>
    ''' GetCstaText names these numbers through its EVENT table, e.g. 21 gives EventReport.
    ''' </summary>
    Public Const evtMonitorVoid = 73        'h49
    Public Const evtSnapshotDeviceData = 77        'h4D
    Public Const evtSystemStatus = &HD3     'Switch
    Public Const evtSystemDir = &HCD     'Switch

    ''' <summary>
    ''' Builds one packet per received message: iCmd is the message type code and sData the body.
    ''' Login and logoff codes only set Event, while data and ROSE codes hand the body to ParseAsn
    ''' with an empty stem, level 0 and "rose" mode, which fills Event, Outcome and fields on the
    ''' returned packet in place.
    ''' </summary>
    Public Function ParseCsta(ByVal iCmd As Int32, ByVal sData As String) As UCClient.dbPacket

        ' An error is passed to DealError with the routine name, and Resume Next carries on at the
        ' statement after the failing one, so decoding does not stop at the first bad statement.
        On Error GoTo L0
        GoTo L1
L0:
        Call DealError(Err.Description & "  @  ParseCsta")
        Resume Next
L1:

        ParseCsta = New UCClient.dbPacket("Csta")

        ' Static keeps the counter for the life of the process, so every packet gets a running
        ' number.
        Static iEvent As Int32 = 0

        iEvent = iEvent + 1
        ' The number runs 1 to 999 and then wraps, so after 999 the next call gives 1, never 0 or
        ' 1000.
        If iEvent >= 1000 Then
            iEvent = 1
        End If
        ParseCsta.Value("EventNo") = iEvent & ""

        ' Codes not listed here, LOGIN_REQ among them, give a packet carrying only EventNo.
        Select Case iCmd
            Case LOGIN_RESP
                ParseCsta.Value("Event") = "SystemLogin"
            Case LOGOFF_REQ
                ParseCsta.Value("Event") = "SystemLogout"
            Case CTI_DATA
                Call ParseAsn(sData, "", 0, "rose", ParseCsta)

            ' Event is set after parsing, so SystemLogin replaces any Event value that ParseAsn
            ' wrote from the body.
            Case LOGIN_RESP3
                Call ParseAsn(sData, "", 0, "rose", ParseCsta)
                ParseCsta.Value("Event") = "SystemLogin"
            Case LOGOFF_REQ3
                ParseCsta.Value("Event") = "SystemLogout"
            Case LOGIN_FAIL3
                ParseCsta.Value("Event") = "SystemLogout"
            Case roseInvoke
                Call ParseAsn(sData, "", 0, "rose", ParseCsta)
            ' CTI_DATA3 arrives here too, as it shares 0xA3 with roseFailure.
            Case roseResponse, roseFailure, roseReject
                Call ParseAsn(sData, "", 0, "rose", ParseCsta)
        End Select

    End Function

    ''' <summary>
    ''' Walks one level of tag-length-value elements in sData and stores each primitive value on
    ''' Packet under sStem plus a field name. sParams is either a mode word such as "rose",
    ''' "CallEvent", "FeatureEvent", "MaintEvent" or "Tel", or a comma list of names for the coming
    ''' values, e.g. "InvokeId,Function". A constructed element gets a new stem and mode from its
    ''' tag and the current mode, then is parsed by a recursive call. As sStem and sParams are
    ''' ByVal, nothing a child changes reaches its parent.
    ''' </summary>
    Public Sub ParseAsn(ByVal sData As String, ByVal sStem As String, ByVal iLevel As Int32, ByVal sParams As String, ByVal Packet As UCClient.dbPacket)

        ' p counts the values named so far in this call and supplies the fallback names p0, p1 and
        ' so on.
        Dim p As Int32, iButton As Int32

        On Error GoTo L0
        GoTo L1
L0:
        Call DealError(Err.Description & "  @  ParseAsn")
        Resume Next
L1:

        Dim iType As Int32
        Dim lValue As Long
        Dim sChunk As String
        Dim sName As String = ""
        Dim sStem2 As String
        Dim sValue As Object = ""

        ' Each pass takes one whole element off the front of sData. A length larger than what
        ' remains just gives a shorter chunk and an empty rest, which ends the loop.
        Do Until Len(sData) = 0
            iType = AscW(Left(sData, 1))
            ' Appending vbNullChar means a lone trailing tag reads as length 0 instead of failing
            ' on an empty string.
            lValue = AscW(Mid(sData, 2, 1) & vbNullChar)
            ' For tag 0xBF the second byte is kept in iButton and the length is in the third byte,
            ' with content from the fourth.
            If iType = evtSolvimex Then
                iButton = lValue
                lValue = AscW(Mid(sData, 3, 1))
                sChunk = Mid(sData, 4, lValue)
                sData = Mid(sData, lValue + 4)
            ElseIf lValue = 129 Then
                lValue = AscW(Mid(sData & vbNullChar, 3, 1))
                sChunk = Mid(sData, 4, lValue)
                sData = Mid(sData, lValue + 4)
            ElseIf lValue = 130 Then
                lValue = AscW(Mid(sData, 3, 1))
                lValue = lValue * 256 + AscW(Mid(sData, 4, 1))

                sChunk = Mid(sData, 5, lValue)
                sData = Mid(sData, lValue + 5)
            Else
                sChunk = Mid(sData, 3, lValue)
                sData = Mid(sData, lValue + 3)
            End If

            ' Bit 0x20 is the ASN.1 constructed flag. Tags such as 0x30, 0x61 and 0xA0 to 0xBF are
            ' parsed recursively, while 0x80 to 0x8A, 0x4E and 0x17 are read as values.
            If iType And CTI_APP Then
                ' sStem2 is the piece added to the child's stem; left empty, the child's keys stay
                ' at the current stem.
                sStem2 = ""

                '---- Parse RoseData - assume ASN.1 ----
                If sParams = "rose" Then

                    ' Clearing sParams means the "rose" mode serves one constructed element. The
                    ' ROSE kind decides the names of the child's leading values, e.g. a Response
                    ' names its first two InvokeId and Function.
                    sParams = ""

                    Select Case iType
                        Case roseInvoke '161
                            sParams = "IncidentNo,Event"
                        Case roseResponse
                            Packet.Value("Event") = "Response"
                            Packet.Value("Outcome") = "Success"
                            sParams = "InvokeId,Function"
                        Case roseFailure
                            Packet.Value("Event") = "Response"
                            Packet.Value("Outcome") = "Failure"
                            sParams = "InvokeId,Error,ErrorCause"
                        Case roseReject
                            Packet.Value("Event") = "Response"
                            Packet.Value("Outcome") = "Reject"
                            sParams = "InvokeId,EventClass"
                    End Select

                ElseIf sParams = "SolvimexEvent" Then

                    ' Default names for a private event's values, replaced below when the element
                    ' is the button event.
                    sParams = "Param1,Param2,Param3"
                    ' The test reads a returned "@@@" default as meaning the packet has no Event
                    ' yet; otherwise the Event already set is kept.
                    If Packet.Value("Event", "@@@") = "@@@" Then
                        ' Tag and button are compared as text, so tag 0xBF with second byte 0x57
                        ' gives "191-87" and matches the ButtonPress arm.
                        Select Case iType & "-" & iButton
                            Case evtSolvimex & "-" & evtSolvimexButton
                                Packet.Value("Event") = "ButtonPress"
                                sParams = "Button,Type"
                            Case Else
                                ' Other private events become PrivateEvent plus the tag in
                                ' decimal, with the chunk's first byte stored as SubEvent.
                                If Len(Packet.Value("Event")) = 0 Then
                                    Packet.Value("Event") = "PrivateEvent" & iType
                                    Packet.Value("SubEvent") = AscW(Left(sChunk, 1))
                                End If
                        End Select
                    End If

                ElseIf sParams = "CallEvent" Then

                    ' Call events pass no name list, so their values get fixed tag names, Device,
                    ' or p-numbered names.
                    sParams = "" '0xA8 13 07 01 00 0B 80 07 00 00 01 02 03 85 2-0
                    ' The child's tag picks the Event name. Tags without an arm here,
                    ' evtNetworkCaps among them, go to Else.
                    Select Case iType
                        Case evtCharging ' %h161
                            Packet.Value("Event") = "Private"
                            Packet.Value("Private\Event") = "Charging"
                        Case evtConferenced 'h162
                            Packet.Value("Event") = "CONFERENCED"
                        Case evtConnCleared 'h163
                            Packet.Value("Event") = "Cleared"
                        Case evtDelivered 'h164
                            Packet.Value("Event") = "RINGING"
                        Case evtDiverted 'h166
                            Packet.Value("Event") = "Diverted"
                        Case evtEstablished 'h167
                            Packet.Value("Event") = "CONNECTED"
                        Case evtFailed 'h168
                            Packet.Value("Event") = "DISCONNECTED"
                        Case evtHeld 'h169
                            Packet.Value("Event") = "HELD"
                        Case evtNetwork 'h171
                            Packet.Value("Event") = "NETWORK"
                        Case evtOriginated 'h173
                            Packet.Value("Event") = "DIALING" 'Leg=1
                        Case evtQueued 'h174
                            Packet.Value("Event") = "Queued"
                        Case evtRetrieved 'h175
                            Packet.Value("Event") = "Retrieved"
                        Case evtService 'h176
                            Packet.Value("Event") = "DIALTONE"
                        Case evtTransfer 'h177
                            Packet.Value("Event") = "Transferred"

                        Case Else
                            ' Else only names the event when none is set yet, e.g. tag 0xA5 gives
                            ' CallEvent165, so an Event from an earlier element is kept.
                            If Len(Packet.Value("Event")) = 0 Then
                                '                        { 0xa8 13 01 01 00 0F 80 08 00 00 00 4e 49 43 08 85 160
                                Packet.Value("Event") = "CallEvent" & iType
                            End If
                    End Select

                ElseIf sParams = "FeatureEvent" Then
                    sParams = ""
                    'NO FEATURE EVENTS ON 4000
                    If m_Is4000 = False Then

                        ' Agent tags 0xA0 to 0xA5 and feature tags 0xA6 to 0xAD are handled
                        ' together; the whole mode is skipped when m_Is4000 is True.
                        Select Case iType
                            Case &HA0 '160
                                Packet.Value("Event") = "AgentState"
                                Packet.Value("State") = "BUSY"
                            Case &HA1 '161
                                Packet.Value("Event") = "AgentState"
                                Packet.Value("State") = "AVAILABLE"
                                Packet.Value("Reason") = "LoggedOn"
                            Case &HA2 '162
                                Packet.Value("Event") = "AgentState"
                                Packet.Value("State") = "LOGGEDOUT"
                            Case &HA3 '163
                                Packet.Value("Event") = "AgentState"
                                Packet.Value("State") = "BREAK"
                            Case &HA4 '164
                                Packet.Value("Event") = "AgentState"
                                Packet.Value("State") = "AVAILABLE"
                                Packet.Value("Reason") = "Normal"
                            Case &HA5 '165
                                Packet.Value("Event") = "AgentState"
                                Packet.Value("State") = "WRAPUP"
                            Case &HA6
                                Packet.Value("Event") = "AutoAnswer"
                            Case &HA7
                                Packet.Value("Event") = "AutoWork"
                            Case &HA8
                                Packet.Value("Event") = "Callback"
                            Case &HA9
                                Packet.Value("Event") = "CallbackMessage"
                            Case &HAA
                                Packet.Value("Event") = "CallerId"
                            Case &HAB
                                Packet.Value("Event") = "DND"
                            Case &HAC
                                Packet.Value("Event") = "Forward"
                                ' ForwardTo names the first list-named value inside the forward
                                ' event.
                                sParams = "ForwardTo"
                            Case &HAD
                                Packet.Value("Event") = "Routing"
                            Case Else
                                If Len(Packet.Value("Event")) = 0 Then
                                    Packet.Value("Event") = "FeatureEvent" & iType
                                End If
                        End Select
                    End If
                ElseIf sParams = "MaintEvent" Then
                    sParams = ""
                    ' The default makes a missing Event count as EventReport, so maintenance tags
                    ' rename only a packet that is still an EventReport or has no Event.
                    If Packet.Value("Event", "EventReport") = "EventReport" Then
                        Select Case iType
                            Case &HA0 '160
                                Packet.Value("Event") = "InService"
                            Case &HA2 '162
                                Packet.Value("Event") = "OutService"
                            Case Else
                                If Len(Packet.Value("Event")) = 0 Then
                                    Packet.Value("Event") = "MaintEvent" & iType
                                End If
                        End Select
                    End If

                ElseIf sStem = "List." And iType >= cstaPrivate0 Then

                    ' Numbered list entries: under a List. stem, tag 0xA0 gives List1. and 0xA1
                    ' gives List2., so the child stem becomes e.g. List.List1. and its first value
                    ' is named Endpoint.
                    sStem2 = "List" & (iType - &H9F) & "."
                    sParams = "Endpoint"

                ElseIf sParams = "Status" Or sParams = "Tel" Then

                    'use as currently

                Else

                    ' Default mode: the tag alone picks the child's stem and mode.
                    Select Case iType
                        ' A SEQUENCE adds no stem and passes the current name list on unchanged,
                        ' so its members are named as if they sat at this level.
                        Case &H30 'xfr
                            'Do not initiate processing... we want internal part only here
                        Case cstaPrivate0 '160 'Call Event
                            ' In a transfer or conference event a 0xA0 element is a connection
                            ' entry rather than the call event itself.
                            Select Case Packet.Value("Event")
                                Case "Transferred", "CONFERENCED"
                                    sStem2 = "Connection"
                                    sParams = "Id,Tel"
                                Case Else
                                    sParams = "CallEvent"
                            End Select
                        Case cstaPrivate1 '161 'Feature Event
                            ' Directly under an Args element the stem is renamed Private for the
                            ' child and for the later siblings at this level, and the first value
                            ' is named Data.
                            If sStem = "Args" Then
                                sStem = "Private"
                                sParams = "Data"
                            ElseIf Packet.Value("Event") = "Transferred" Then
                                ' In a transfer or conference event 0xA1 holds the connection
                                ' list, whose entries take the List. branch above.
                                sStem2 = "List."
                                sParams = ""
                            ElseIf Packet.Value("Event") = "CONFERENCED" Then
                                sStem2 = "List."
                                sParams = ""
                            Else
                                sParams = "FeatureEvent"
                            End If
                        Case cstaPrivate2 '162 'Agent Event
                            ' AgentEvent has no branch of its own above, so the child's
                            ' constructed elements go through this tag table and its first
                            ' list-named value takes the name AgentEvent.
                            sParams = "AgentEvent"
                        Case typMaintEvent '165 'Maint Event
                            sParams = "MaintEvent"
                        Case cstaPrivate4  '164 'Confirmation
                            sParams = "FeatureEvent"
                        ' typList groups calls under a Calls. stem and passes the current name
                        ' list on.
                        Case typList
                            sStem2 = "Calls."
                        ' Device stems have no trailing dot and use Tel mode, so at the top level
                        ' a device number inside a calling device is stored as CallerTel, and a
                        ' second one as CallerTel2.
                        Case typCallingDevice
                            sStem2 = "Caller"
                            sParams = "Tel"
                        Case typCalledDevice
                            sStem2 = "Called"
                            sParams = "Tel"
                        Case typSubjectDevice
                            sStem2 = "Subject"
                            sParams = "Tel"
                        Case typRedirectionDevice
                            sStem2 = "Redirection"
                            sParams = "Tel"
                        Case typOriginatingDevice
                            sStem2 = "Origin"
                            sParams = "Tel"
                        Case typAssociatedDevice
                            sStem2 = "Associated"
                            sParams = "Tel"
                        Case typNetworkCallingDevice
                            sStem2 = "Network"
                            sParams = "Tel"
                        ' Id,Tel names the first two list-named values. Tags with fixed names,
                        ' such as 0x82 (Id), do not use up the list.
                        Case typConnectionId
                            sStem2 = "Connection"
                            sParams = "Id,Tel"
                        Case typMonitorCrossRefId
                            sStem2 = "XRef"
                        Case typSnapshot
                            sStem2 = ""
                        Case typCSTAArgs
                            sStem2 = "Args"
                        ' The 0xBF element loses its first content character before its contents
                        ' are parsed.
                        Case evtSolvimex
                            sStem2 = ""
                            sChunk = Mid(sChunk, 2)
                        Case typCorrelator
                            sStem2 = "Private"
                        Case Else
                            ' Unknown constructed tags use their hex value as stem, e.g. 0xA7
                            ' gives A7., so their values still get distinct keys.
                            sStem2 = Hex(iType) & "."
                    End Select
                End If

                ' The child gets the extended stem, one level deeper, and the mode chosen above.
                Call ParseAsn(sChunk, sStem & sStem2, iLevel + 1, sParams, Packet)
                ' The name list goes to the first constructed child only; later values at this
                ' level fall back to fixed or p-numbered names.
                sParams = ""
            Else

                ' Primitive element: known tags get fixed names, others the next name from
                ' sParams. Some arms also rewrite iType so that a different rule below decodes the
                ' value.
                Select Case iType 'Private: Connection State
                    Case typConnState 'H4E
                        sName = "ConnectionState"
                        iType = typShortInt
                    Case typMonitorId 'Monitored Endpoint
                        sName = "Monitor"
                    Case typReason 'Reason for Delivery
                        sName = "Reason"
                        iType = typShortInt
                    Case typCallId 'Connection Tag
                        sName = "Id"
                        ' In an agent-state event the 0x82 value is the agent; it is kept as raw
                        ' text and later prefixed with A.
                        If Packet.Value("Event") = "AgentState" Then
                            sName = "Agent"
                            iType = typAgent
                        End If
                    Case typUnknown
                        sName = ""
                    Case typAgent
                        sName = "Agent"
                    Case typTime 'H17 
                        sName = "Time"
                    Case typMonitor 'H55
                        sName = "Monitor"
                    Case typASN1_ENUMERATED ' h0A
                        sName = "Enumerated"
                    Case typState
                        sName = "State"
                    ' Tag 22 is stored as plain text under the name Text.
                    Case typBString
                        sName = "Text"
                        iType = typString
                    Case typCustom
                        sName = "Definition"
                        ' The next list-named value after a Definition is named Value.
                        sParams = "Value"
                    Case Else
                        ' With no names left in an agent-state event, the value is taken as the
                        ' agent.
                        If Len(sParams) = 0 And UCase(Packet.Value("Event")) = "AGENTSTATE" Then
                            sParams = "Agent"
                        End If

                        ' Takes the first comma-separated name and keeps the rest for later
                        ' values. The appended comma covers the last name, e.g.
                        ' "InvokeId,Function" gives InvokeId now and leaves Function.
                        sName = Left(sParams, InStr(sParams & ",", ",") - 1)
                        sParams = Mid(sParams, InStr(sParams & ",", ",") + 1)

                        ' When the list is used up, tag 0x80 is named Device and anything else p
                        ' plus the count of values seen in this call, e.g. p2 for the third.
                        If Len(sName) = 0 Then
                            If iType = typDevice Then
                                sName = "Device"
                            Else
                                sName = "p" & p
                            End If
                        End If

                        ' A Button value is forced to the integer rule so its bytes become a
                        ' number.
                        If sName = "Button" Then
                            iType = typLongInt
                        End If

                End Select

                p = p + 1
                ' Agent values are kept as received text, whatever the tag.
                If iType = typAgent Then
                    sValue = sChunk
                Else

                    ' The low four bits of the tag, possibly rewritten above, choose the decoder.
                    ' So 0x02 and 0x82 both take the integer rule, and 0x04 or 0x80 the text
                    ' rules.
                    Select Case iType And &HF

                        Case 10 'Enumerated

                            lValue = 0
                            sChunk = Left(sChunk, 4)
                            Do Until Len(sChunk) = 0
                                ' Up to four bytes are read big-endian by building a hex literal
                                ' as text and letting it convert to Long, e.g. bytes 01 2C give
                                ' "&h001" = 1, then "&h12C" = 300.
                                lValue = "&h" & Hex(lValue) & Right("0" & Hex(AscW(sChunk)), 2)
                                sChunk = Mid(sChunk, 2)
                            Loop

                            ' A generic enumerated value is looked up under the event name, e.g.
                            ' Event RINGING gives RINGINGEnum, which GetCstaText reads with the
                            ' cause table.
                            If sName = "Enumerated" Then
                                sName = Packet.Value("Event") & "Enum"
                            End If

                            sValue = GetCstaText(sName, lValue)

                        Case 1, 2, 5 'Short Int, State, Long Int
                            ' sParams holds what is left after naming, so this matches a
                            ' fixed-name tag such as 0x81 that arrives while the mode is still Tel
                            ' or Endpoint. The value is then stored as raw text named Tel.
                            If sParams = "Tel" Or sParams = "Endpoint" Then
                                sName = "Tel"
                                sValue = sChunk
                            Else
                                lValue = 0
                                sChunk = Left(sChunk, 4)


                                ' The same four-byte big-endian read as for enumerated values.
                                Do Until Len(sChunk) = 0
                                    lValue = "&h" & Hex(lValue) & Right("0" & Hex(AscW(sChunk)), 2)
                                    sChunk = Mid(sChunk, 2)
                                Loop

                                'If part of cause or state, handle it

                                Select Case sName

                                    ' These names carry codes that GetCstaText turns into words. A
                                    ' Cause is read from the ErrorCause table when IsTrue accepts
                                    ' the packet's Error value, e.g. 12 gives InvalidDeviceId.
                                    Case "Cause", "Reason", "Event", "ConnectionState", "Function", "ErrorCause"
                                        If IsTrue(Packet.Value("Error")) And sName = "Cause" Then
                                            sValue = GetCstaText("ErrorCause", lValue)
                                        Else
                                            sValue = GetCstaText(sName, lValue)
                                        End If
                                    Case "State"
                                        ' State is a flag: any non-zero value gives On.
                                        sValue = IIf(lValue <> 0, "On", "Off")
                                    Case Else
                                        sValue = lValue
                                End Select
                            End If
                        ' Bit strings and custom values are stored as the trimmed hex text from
                        ' GetHex.
                        Case 3, 6 'Hex
                            sValue = Trim(GetHex(sChunk))
                        Case Else
                            If sName = "Time" And Len(sChunk) > 0 Then
                                ' Content is the characters YYMMDDhhmmss, rearranged to DD/MM/YY
                                ' hh:mm:ss, and read in that fixed order whatever the culture.
                                sValue = DateTime.ParseExact(Mid(sChunk, 5, 2) & "/" & Mid(sChunk, 3, 2) & "/" & Left(sChunk, 2) _
                                & " " & Mid(sChunk, 7, 2) & ":" & Mid(sChunk, 9, 2) & ":" & Mid(sChunk, 11, 2), "dd/MM/yy HH:mm:ss", Globalization.CultureInfo.InvariantCulture)
                            ElseIf sName = "Id" Then
                                ' Ids of up to four bytes become a decimal string through the same
                                ' big-endian read, and longer ones are kept as hex text. This arm
                                ' is reached only for tags whose low bits fall outside the cases
                                ' above, such as an octet string named Id from a list; tag 0x82
                                ' takes the integer rule instead.
                                lValue = 0
                                If Len(sChunk) > 4 Then
                                    sValue = GetHex(sChunk)
                                Else
                                    Do Until Len(sChunk) = 0
                                        lValue = "&h" & Hex(lValue) & Right("0" & Hex(AscW(sChunk)), 2)
                                        sChunk = Mid(sChunk, 2)
                                    Loop
                                    sValue = lValue & ""
                                End If
                            ElseIf sName = "Tel" Or sName = "Text" Then
                                sValue = sChunk
                            ElseIf sName = "Data" Or sName = "Value" Then
                                'For Definition Value and Private Slot 3 Data - 
                                If sStem = "snmp" Then ' give text straight in most cases
                                    ' Under an snmp stem, Data and Value are stored as trimmed
                                    ' text, elsewhere as hex.
                                    sValue = Trim(sChunk)
                                Else
                                    sValue = Trim(GetHex(sChunk))
                                End If

                            Else
                                sValue = sChunk
                            End If
                    End Select
                End If

                ' Agent values get an A prefix, e.g. 1234 becomes A1234.
                If sName = "Agent" Then
                    sValue = "A" & sValue
                End If

                ' Repeated keys get a numeric suffix: CallerTel first, then CallerTel2, CallerTel3
                ' and so on up to 100. iType is free to serve as that counter because the tag is
                ' no longer needed; if all 100 keys are taken, the value is not stored.
                sStem2 = sStem & sName
                iType = &H1
                Do
                    sName = sStem2 & IIf(iType = 1, "", iType)
                    ' A key counts as free when Value returns the "#" default given here.
                    If Packet.Value(sName, "#") & "" = "#" Then
                        Packet.Value(sName, True) = sValue
                        Exit Do
                    End If
                    iType = iType + 1
                Loop Until iType > 100
            End If
        Loop

    End Sub

    ''' <summary>
    ''' Encodes a text value as a tag character, one length character and the content, e.g.
    ''' csPack(&amp;H80, "201") gives 0x80, 0x03 and then 201. The length character is Len(sValue)
    ''' as a single character, whatever its size.
    ''' </summary>
    Public Function csPack(ByVal iType As Int32, ByVal sValue As String, Optional ByVal minsize As Int32 = 0) As String
        On Error GoTo L0
        GoTo L1
L0:
        Call DealError(Err.Description & "  @  csPack")
        Resume Next
L1:
        Dim iLength As Int32
        iLength = Len(sValue)
        csPack = ChrW(iType) & ChrW(iLength) & sValue
    End Function

    ''' <summary>
    ''' Encodes an integer as tag, length and big-endian two's-complement bytes, using the fewest
    ''' bytes unless minsize asks for more.
    ''' </summary>
    Public Function csPack(ByVal iType As Int32, ByVal iValue As Int32, Optional ByVal minsize As Int32 = 0) As String
        On Error GoTo L0
        GoTo L1
L0:
        Call DealError(Err.Description & "  @  csPack")
        Resume Next
L1:
        Dim iLength As Int32
        Dim sValue As String = ""
        Dim iTemp As Int32, iNext As Int32

        iTemp = iValue
        ' minsize 0 means at least one byte, so 0 is encoded as a single 00.
        If minsize = 0 Then
            minsize = 1
        End If
        ' The loop stops once minsize bytes are written and the high part left over is zero or
        ' negative, e.g. 300 gives 2C, then 01, ending as 01 2C.
        Do Until Len(sValue) >= minsize And iTemp <= 0
            ' Int rounds down, so each byte stays in 0..255 even for negative input. For -1 the
            ' first quotient is -1, so the result is FF, padded with FF up to minsize.
            iNext = Int(iTemp / &H100)
            sValue = ChrW(iTemp - iNext * &H100) & sValue
            iTemp = iNext
            ' With minsize -1 the size test always passes, so a value of 0 writes no content bytes
            ' and gives only the tag and length 0.
            If iTemp = 0 And minsize = -1 Then Exit Do
        Loop
        ' A negative value whose top byte reads as positive gets a leading FF, e.g. -200 gives 38,
        ' then FF 38, which is -200 in two bytes.
        If iValue < 0 AndAlso AscW(sValue) < &H80 Then sValue = ChrW(&HFF) & sValue
        ' E.g. 200 with tag 2 gives C8, which is padded to 00 C8; other tags keep C8.
        If iValue > 0 AndAlso (iType = 2 Or iType = 10) AndAlso AscW(sValue) >= &H80 Then sValue = ChrW(0) & sValue ' an INTEGER or ENUMERATED stays positive

        iLength = Len(sValue)
        ' E.g. csPack(2, 300) returns the characters 02 02 01 2C.
        csPack = ChrW(iType) & ChrW(iLength) & sValue
    End Function

    ''' <summary>
    ''' Turns a numeric code into a word, with the table chosen by sType regardless of case. Codes a
    ''' table lacks, and unknown types, drop out of the Select to the last line, e.g. ("Reason", 99)
    ''' gives Reason-99.
    ''' </summary>
    Public Function GetCstaText(ByVal sType As String, ByVal iValue As Int32) As Object
        On Error GoTo L0
        GoTo L1
L0:
        Call DealError(Err.Description & "  @  GetCause")
        Resume Next
L1:

        Select Case UCase(sType)

            Case "SYSTEMSTATUSENUM"
                Select Case iValue
                    Case -1
                        Return ""
                    Case 0
                        Return "Initializing"
                    Case 1
                        Return "Enabled"
                    Case 2
                        Return "Normal"
                    Case 3
                        Return "Error"
                    Case 4
                        Return "Disabled"
                End Select

            Case "FORWARDENUM"
                Select Case iValue
                    Case 11
                        Return "DND"
                    Case 10
                        Return "DNDINT"
                    Case 8
                        Return "FORWARD"
                    Case 7
                        Return "FORWARDINT"
                    ' Case 9 has no Return, so 9 falls through to the type-dash-value text.
                    Case 9
                End Select

            Case "RESPONSEENUM"

                Select Case iValue
                    Case 1
                        Return "Generic"
                    Case 2
                        Return "LimitExceeded"
                    Case 3
                        Return "OutOfRange"
                    Case 4
                        Return "OutOfService"
                    Case 12
                        Return "InvalidDeviceId"
                End Select

            Case "CONNECTIONSTATE"

                'Enumerations - 2.4=1.3
                '   Null a
                '   Pending b
                '   Originated 1
                '   Delivered 2
                '   Received 3
                '   Established 4
                '   EstablishedHeld 5?
                '   ReceivedOnHold 6?
                '   Queued 7
                '   QueuedHeld ..
                '   Blocked c
                '   Failed 9
                '   FailedHeld d

                'Pre-2.4-1.2.x
                '   Idle 0
                '   Dialtone 1
                '   Ringing 2
                '   Connected 3
                '   Held 4
                '   Queuing 5
                '   Failed 6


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

            ' Both 0 and 3 give AVAILABLE.
            Case "AGENTSTATE"

                Select Case iValue
                    Case 0
                        Return "AVAILABLE"
                    Case 1
                        Return "LOGGEDOUT"
                    Case 2
                        Return "BREAK"
                    Case 3
                        Return "AVAILABLE"
                    Case 4
                        Return "WRAPUP"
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
                    ' typConnState is used here only as the number 78, so a Reason of 78 means
                    ' Normal; 1312 gives empty text.
                    Case typConnState  '4E
                        Return "Normal"
                    Case 1312
                        Return ""
                End Select

            ' This table never falls through: unlisted codes become Error plus the number, e.g.
            ' Error5.
            Case "ERRORCAUSE"

                Select Case iValue
                    Case 12
                        Return "InvalidDeviceId"
                    Case Else
                        Return "Error" & iValue
                End Select

            Case "FUNCTION"

                Select Case iValue
                    Case 1
                        Return "Alternate"
                    Case 2
                        Return "Answer"
                    Case 5
                        Return "ClearConn"
                    Case 6
                        Return "Conference"
                    Case 7
                        Return "Consult"
                    Case 8
                        Return "Divert"
                    Case 9
                        Return "Hold"
                    Case 10
                        Return "MakeCall"
                    Case 12
                        Return "Query"
                    Case 13
                        Return "Reconnect"
                    Case 14
                        Return "Retrieve"
                    Case 15
                        Return "SetFeature"
                    Case 19
                        Return "SendDtmf"
                    Case 21
                        Return "EventReport"
                    Case 50
                        Return "TransferBlind"
                    Case 16
                        Return "Transfer"
                    Case 71
                        Return "MonitorStart"
                    Case 73
                        Return "MonitorStop"
                    Case 74
                        Return "Snapshot"
                    Case 218
                        Return "Deflect"
                    Case 274
                        Return "SetDisplay"

                    Case 304
                        Return "GetAgent"
                    Case 308
                        Return "GetDnd"
                    Case 309
                        Return "GetForward"
                    Case 267
                        Return "GetMessage"

                    Case 316
                        Return "SetDnd"
                    Case 317
                        Return "SetForward"
                    Case &HCC
                        Return "GetSwitchingFunctionDevices"

                End Select

            Case "EVENT"

                Select Case iValue
                    Case 21
                        Return "EventReport"
                    Case &HD3 'Switch
                        Return "SystemStatus"
                    Case &HCD 'Switch
                        Return "SystemDirectory"
                    Case evtSnapshotDeviceData
                        Return "SnapshotDeviceData"
                    Case 73
                        Return "MonitorVoid"
                End Select

            ' Every call-event enumeration shares the cause table. ParseAsn looks them up as the
            ' event name plus Enum, e.g. HELDEnum.
            Case "CAUSE", "AGENTSTATEENUM", "CLEAREDENUM", "CONFERENCEDENUM", "CONNECTEDENUM", _
                        "DIALTONEENUM", "DIALINGENUM", "DISCONNECTEDENUM", "DIVERTEDENUM", "HELDENUM", _
                        "NETWORKENUM", "RETRIEVEDENUM", "RINGINGENUM", "TRANSFERREDENUM"

                'If we support cause, drop through, otherwize return numeric value
                '................Csta3 Causes
                Select Case iValue

                    'Uknown types  - hideout
                    Case 9 'Forwarded
                        Return "CallForward"

                    'Skip - HideOut
                    Case &HFA
                        Return ""

                    'Normal
                    Case &HFFFFS, &HFF
                        ' &HFFFFS is a Short literal equal to -1, so both -1 and 255 give
                        ' NormalClearing.
                        Return "NormalClearing"

                    '.... Csta 2.4/3 Causes
                    Case 15 '0xf
                        Return "BadDestination"
                    Case 40 '0x28
                        Return "NetworkSignal"
                    Case 46 '46 0x2e
                        Return "Conference"
                    Case 8
                        Return "CallForward"


                    '.... Csta 1.2x Causes
                    Case 0
                        Return "All"
                    Case 16
                        Return "Busy"
                    Case 17
                    ' 17 has no Return and falls through to the type-dash-value text. Some words
                    ' appear under two codes, such as Busy for 3 and 16.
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
                    Case 10
                        Return "CallNotAnswered"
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

        ' Every unlisted code ends here, with the type as passed, e.g. ("ConnectionState", 9)
        ' gives ConnectionState-9.
        Return (sType & "-" & iValue)

    End Function
End Module
