' Decodes tagged binary messages from the switch into a dbPacket of named values, and encodes
' single values back into the same tag-length-value layout. ParseCsta stamps each packet with a
' rolling event number and, for the login and logoff command codes, an event name. It then hands
' the raw string to ParseAsn, which walks the elements recursively, builds key names from the
' enclosing tags, and stores each primitive value under a unique key. The sParams string carries
' state through that recursion: it holds either a context keyword or a comma list of names for the
' coming primitive values. GetCstaText turns numeric codes into text for ParseAsn, and the two
' csPack overloads build outgoing elements; every routine reports errors through DealError and
' resumes at the next statement.
Option Strict Off
Option Explicit On

Imports UCClient

''' <summary>
''' The constants below are grouped by role, and several groups reuse the same byte values, so a
''' value only has meaning together with the parsing context that ParseAsn is in when it reads it.
''' </summary>
Friend Module Csta

    '
    'Module:    Csta.bas
    'Purpose:   Host ACD: Message (to/from switch) Control
    '

    '-------------------------------------- CONSTANTS

    'UCServer specific
    Public Const Ack0 = &H30

    'Transmission control
    Public Const DLE = &H10
    Public Const STX = &H2
    Public Const ETX = &H3

    'Extension functions
    Public Const CTI_APP = &H20
    Public Const CTI_APP3 = &H26
    Public Const LOGIN_REQ3 = &H60
    Public Const LOGIN_RESP3 = &H61
    Public Const LOGOFF_REQ3 = &H62
    Public Const LOGIN_DATA3 = &H63
    Public Const LOGIN_FAIL3 = &H64

    'Transport control
    Public Const CTI_LOGIN = 0
    Public Const USER_PP = &H11
    Public Const USER_NAME = &HA
    Public Const USER_PWD = &HB

    'Logging field
    Public Const LOGIN_REQ = 0
    Public Const LOGIN_RESP = 1
    Public Const LOGOFF_REQ = 2
    Public Const AINFO = 3

    'Data types
    Public Const typState = &H1
    Public Const typShortInt = &H2
    Public Const typBitMask = &H3
    Public Const typOString = &H4
    Public Const typLongInt = &H5
    Public Const typMonitorInt = &H15
    Public Const typCustom = &H6
    Public Const typCustom2 = &H7
    Public Const typCause = &HA
    Public Const typEnum = &HE
    Public Const typBString = &H16
    Public Const typTime = &H17      'Custom override
    Public Const typString = &H18    'Custom override
    Public Const typSequence = &H30
    Public Const typMonitor = &H55
    Public Const cstaPrivate0 = &HA0
    Public Const cstaPrivate1 = &HA1
    Public Const cstaPrivate2 = &HA2
    Public Const cstaPrivate3 = &HA3
    Public Const cstaPrivate4 = &HA4
    Public Const cstaPrivateC = &HAC

    'ASN1 Data types
    Public Const typASN1_UNDEF = -1
    Public Const typASN1_EOC = 0
    Public Const typASN1_BOOLEAN = 1
    Public Const typASN1_INTEGER = 2
    ''' <summary>
    ''' The NEG variants add &amp;H100 to the base tag, which moves them outside the one-byte tag
    ''' range. For example, INTEGER 2 becomes 258 and ENUMERATED 10 becomes 266, so they can never
    ''' equal a tag read from the data.
    ''' </summary>
    Public Const typASN1_NEG_INTEGER = typASN1_INTEGER + &H100
    Public Const typASN1_BIT_STRING = 3
    Public Const typASN1_OCTET_STRING = 4
    Public Const typASN1_NULL = 5
    Public Const typASN1_OBJECT = &H6
    Public Const typASN1_OBJECT_DESCRIPTOR = &H7
    Public Const typASN1_EXTERNAL = &H8
    Public Const typASN1_REAL = &H9
    Public Const typASN1_ENUMERATED = &HA
    Public Const typASN1_NEG_ENUMERATED = typASN1_ENUMERATED + &H100
    Public Const typASN1_SEQUENCE = &H10
    Public Const typASN1_SET = &H11
    Public Const typASN1_NUMERICSTRING = &H12
    Public Const typASN1_PRINTABLESTRING = &H13
    Public Const typASN1_T61STRING = &H14
    Public Const typASN1_TELETEXSTRING = &H14
    Public Const typASN1_VIDEOTEXSTRING = &H15
    Public Const typASN1_IA5STRING = &H16
    Public Const typASN1_UTCTIME = &H17
    Public Const typASN1_GENERALIZEDTIME = &H18
    Public Const typASN1_GRAPHICSTRING = &H19
    Public Const typASN1_ISO64STRING = &H1A
    Public Const typASN1_VISIBLESTRING = &H1A
    Public Const typASN1_GENERALSTRING = &H1B
    Public Const typASN1_UNIVERSALSTRING = &H1C
    Public Const typASN1_BMPSTRING = &H1E

    'Private data types
    Public Const typList = &HA6
    Public Const typConnState = &H4E
    Public Const typCallingDevice = &H61
    Public Const typCalledDevice = &H62
    Public Const typSubjectDevice = &H63
    Public Const typRedirectionDevice = &H64
    Public Const typOriginatingDevice = &H65
    Public Const typConnectionId = &H6B
    Public Const typCalls = &H6D
    Public Const typCorrelator = &H71
    Public Const typMonitorCrossRefId = &H75
    Public Const typSnapshot = &H76
    Public Const typPrivate7D = &H7D
    Public Const typCSTAArgs = &H7E   'CSTA Args
    Public Const typDevice = &H80
    Public Const typMonitorId = &H81
    Public Const typCallId = &H82
    Public Const typReason = &H83
    ''' <summary>
    ''' typDynamic has the same value as typReason, and ParseAsn only tests typReason, so an element
    ''' with this tag is named Reason or DynamicId there.
    ''' </summary>
    Public Const typDynamic = &H83
    Public Const typDevice2 = &H84
    Public Const typTrunk = &H87
    Public Const typAgent = &H8A
    Public Const typTransferInfo = &HA2

    'Call States
    Public Const stateNull = &H0: Public Const statePending = &H1: Public Const stateOriginated = &H3
    Public Const stateDelivered = &H23: Public Const stateDeliveredHeld = &H24
    Public Const stateReceived = &H32: Public Const stateEstablished = &H33: Public Const stateEstablishedHeld = &H34
    Public Const stateReceivedOnHold = &H42: Public Const stateEstablishedOnHold = &H43
    Public Const stateQueued = &H53: Public Const stateQueuedHeld = &H54
    Public Const stateBlocked = &H60: Public Const stateFailed = &H63: Public Const stateFailedHeld = &H64

    'Functions


    Public Const fnAltCall = &H1
    Public Const fnAnswer = &H2
    Public Const fnClearConn = &H5
    Public Const fnConference = &H6
    Public Const fnConsult = &H7
    Public Const fnDivert = &H8
    Public Const fnHold = &H9
    Public Const fnMakecall = &HA
    Public Const fnQuery = &HC
    Public Const fnReconnect = &HD
    Public Const fnRetrieve = &HE
    Public Const fnSetFeature = &HF
    Public Const fnSendDTMF = &H13
    Public Const fnEventReport = &H15
    ''' <summary>
    ''' This value is decimal, unlike its neighbours: 50 is &amp;H32, which sits just below fnEscape
    ''' at &amp;H33.
    ''' </summary>
    Public Const fnTransferBlind = 50
    Public Const fnTransfer = &H10
    Public Const fnMonitorStart = &H47
    Public Const fnMonitorStop = &H49
    Public Const fnSnapshot = &H4A
    Public Const fnEscape = &H33
    Public Const fnSystemStatus = &H34
    Public Const fnDeflect = &HDA
    Public Const fnButtonPress = &H104
    Public Const fnGetMsg = &H10B    'Get Displayed Message
    Public Const fnSetDisplay = &H112 'Set Feature Application Display
    Public Const fnSetLamp = &H114
    Public Const fnGetDnd = &H134 'DND
    Public Const fnGetFwd = &H135 'forward

    'Custom type subtypes
    Public Const roseData = &HA0
    Public Const roseInvoke = &HA1
    Public Const roseResponse = &HA2
    Public Const roseFailure = &HA3
    Public Const roseReject = &HA4

    ''' <summary>
    ''' These event group tags share the values &amp;HA0 to &amp;HA4 with the rose* and cstaPrivate*
    ''' constants. ParseAsn treats a tag as a rose kind only while its sParams is "rose", and as an
    ''' event group tag otherwise.
    ''' </summary>
    Public Const typCallEvent = &HA0          'Call Event
    Public Const typFeatureEvent = &HA1       'Feature Event
    Public Const typAgentEvent = &HA2         'Agent Event
    Public Const typMaintEvent = &HA3         'Maintenance Event
    Public Const typSolvimexEvent = &HA4         'Solvimex Button Press

    'Call Events
    Public Const evtConferenced = &HA1
    Public Const evtConnCleared = &HA2
    Public Const evtDelivered = &HA3
    Public Const evtDiverted = &HA4
    Public Const evtEstablished = &HA5
    Public Const evtFailed = &HA6
    Public Const evtHeld = &HA7
    Public Const evtNetwork = &HA8
    Public Const evtOriginated = &HA9
    Public Const evtQueued = &HAA
    Public Const evtRetrieved = &HAB
    Public Const evtService = &HAC
    Public Const evtTransfer = &HAD
    'Feature Events
    Public Const evtCallInfo = &HA1
    Public Const evtDND = &HA2
    Public Const evtForward = &HA3
    Public Const evtMessage = &HA4
    'Agent Events
    Public Const evtAgentBusy = &HA0
    Public Const evtAgentLoggedOn = &HA1
    Public Const evtAgentLoggedOff = &HA2
    Public Const evtAgentNotReady = &HA3
    Public Const evtAgentReady = &HA4
    Public Const evtAgentWrapup = &HA5
    'Maintenance Events
    Public Const evtInService = &HA0
    Public Const evtOutService = &HA1
    'Solvimex Events
    Public Const evtSolvimex = &HBF
    Public Const evtSolvimexButton = &H57


    '-------------------------------------- FUNCTIONS

    Public Function ParseCsta(ByVal iCmd As Integer, ByVal sData As String) As dbPacket
        On Error GoTo DealError
        Dim pkt As New dbPacket("Csta")
        ' Static keeps the counter across calls, so packets are numbered 1 to 999 and then wrap.
        ' After 999 the counter reaches 1000 and is reset to 1.
        Static iSeq As Integer = 0

        iSeq = iSeq + 1
        If iSeq >= 1000 Then iSeq = 1
        pkt.Value("EventNo") = iSeq & ""

        ' Cases with no body still match their code, so those commands leave Event unset for
        ' ParseAsn to fill in.
        Select Case iCmd
          Case LOGIN_RESP
            pkt.Value("Event") = "SystemLogin"
          Case LOGOFF_REQ
            pkt.Value("Event") = "SystemLogout"
          Case AINFO
          Case LOGIN_RESP3
            pkt.Value("Event") = "SystemLogin"
          Case LOGOFF_REQ3
            pkt.Value("Event") = "SystemLogout"
          Case LOGIN_FAIL3
            pkt.Value("Event") = "SystemLogout"
          Case typFeatureEvent
          Case typAgentEvent
          Case typMaintEvent
          Case typSolvimexEvent
        End Select
        ' Parsing starts at the root with an empty key stem, level 0 and the keyword "rose", so
        ' the first constructed element is read as a ROSE invoke, response, failure or reject.
        ParseAsn(sData, "", 0, "rose", pkt)
        Return pkt
DealError:
        DealError(Err.Description & "  @  ParseCsta")
        Resume Next
    End Function

    ''' <summary>
    ''' Each pass of the loop removes one tag-length-value element from the front of sData. A
    ''' constructed element (tag bit &amp;H20 set) is parsed recursively with an extended key stem.
    ''' A primitive element is decoded and stored in Packet. sParams is passed ByVal, so changes
    ''' made at this level affect later siblings and the children passed below, but never the
    ''' caller.
    ''' </summary>
    Public Sub ParseAsn(ByVal sData As String, ByVal sStem As String, ByVal iLevel As Integer, ByVal sParams As String, ByVal Packet As dbPacket)
        On Error GoTo DealError
        Dim iParams As Integer   'Count of params at this level
        Dim iChr As Integer, iLen As Long, sVal As String
        ' sParam is set only once per call, so a primitive with an unmapped tag reuses the name of
        ' the primitive before it at this level. The unique-name scan then numbers the repeat.
        Dim sParam As String = ""
        Dim sSuffix As String
        Dim vValue As Object = ""

        Dim iSolvimex As Integer

        Do While Len(sData) <> 0
            iChr = AscW(Left(sData, 1))
            ' Chr(0) is appended so that AscW still gets a character when only the tag byte is
            ' left; the length then reads as 0 and the loop ends.
            iLen = AscW(Mid(sData, 2, 1) & Chr(0))
            'Custom handling
            If iChr = evtSolvimex Then
                iSolvimex = iLen
                iLen = AscW(Mid(sData, 3, 1))
                sVal = Mid(sData, 4, iLen)
                sData = Mid(sData, iLen + 4)
            ElseIf iLen = typMonitorId Then
                iLen = AscW(Mid(sData, 3, 1))
                sVal = Mid(sData, 4, iLen)
                sData = Mid(sData, iLen + 4)
            ElseIf iLen = typCallId Then
                iLen = AscW(Mid(sData, 3, 1))
                iLen = iLen * 256 + AscW(Mid(sData, 4, 1))
                sVal = Mid(sData, 5, iLen)
                sData = Mid(sData, iLen + 5)
            Else 'Next byte is packet length
                ' If iLen is larger than the data that is left, Mid returns only what remains and
                ' sData becomes empty, so the loop ends instead of reading past the end.
                sVal = Mid(sData, 3, iLen)
                sData = Mid(sData, iLen + 3)
            End If

            ' Bit &H20 is the BER constructed flag. evtSolvimex (&HBF) also has it set, so it is
            ' always handled in this branch.
            If (iChr And CTI_APP) <> 0 Then
                sSuffix = ""
                ' At the root the first constructed tag chooses the positional names for the
                ' primitives that follow. Because sParams is changed at this level, later root
                ' siblings also see that list.
                If sParams = "rose" Then  'Build list of params at this level
                    sParams = ""  'Select case by RRR value
                    Select Case iChr
                      Case roseInvoke
                        sParams = "IncidentNo,Function,Monitor,AEvent"
                      Case roseResponse
                        Packet.Value("Event") = "Response"
                        Packet.Value("Outcome") = "Success"
                        sParams = "InvokeId,Function"
                      Case roseFailure
                        Packet.Value("Event") = "Response"
                        Packet.Value("Outcome") = "Failure"
                        sParams = "InvokeId,Error"
                      Case roseReject
                        Packet.Value("Event") = "Response"
                        Packet.Value("Outcome") = "Reject"
                        sParams = "InvokeId,Function"
                    End Select
                Else
                    If sParams = "SolvimexEvent" Then
                        sParams = "Param1,Param2,Param3"
                        ' The sentinel "@@@" is passed as the second argument and compared with
                        ' the result, so an event name is only set when the packet does not yet
                        ' have one. The first event name found therefore wins.
                        If Packet.Value("Event", "@@@") = "@@@" Then
                            ' The tag and the subtype byte saved earlier are joined as text so
                            ' that both can be matched in one Case. With the button subtype, the
                            ' next two primitives are named Button and Type.
                            Select Case iChr & "-" & iSolvimex
                              Case evtSolvimex & "-" & evtSolvimexButton
                                Packet.Value("Event") = "ButtonPress"
                                sParams = "Button,Type"
                              Case Else
                                If Len(Packet.Value("Event")) = 0 Then
                                    Packet.Value("Event") = "PrivateEvent" & iChr
                                    Packet.Value("SubEvent") = AscW(Left(sVal, 1))
                                End If
                            End Select
                        End If
                    ElseIf sParams = "CallEvent" Then 'These are subsets of Private SSS
                        ' sParams is cleared before the mapping, so the children of a call event
                        ' get names from their own tags, not from a list.
                        sParams = ""
                        If Packet.Value("Event", "@@@") = "@@@" Then
                            Select Case iChr
                              Case evtConferenced : Packet.Value("Event") = "CONFERENCED"
                              Case evtConnCleared : Packet.Value("Event") = "Cleared"
                              Case evtDelivered : Packet.Value("Event") = "RINGING"
                              Case evtDiverted : Packet.Value("Event") = "Diverted"
                              Case evtEstablished : Packet.Value("Event") = "CONNECTED"
                              Case evtFailed : Packet.Value("Event") = "DISCONNECTED"
                              Case evtHeld : Packet.Value("Event") = "HELD"
                              Case evtNetwork : Packet.Value("Event") = "NETWORK"
                              Case evtOriginated : Packet.Value("Event") = "DIALING"
                              Case evtQueued : Packet.Value("Event") = "Queued"
                              Case evtRetrieved : Packet.Value("Event") = "Retrieved"
                              Case evtService : Packet.Value("Event") = "DIALTONE"
                              Case evtTransfer : Packet.Value("Event") = "Transferred"
                              Case Else
                                If Len(Packet.Value("Event")) = 0 Then Packet.Value("Event") = "CallEvent" & iChr
                            End Select
                        End If
                    ElseIf sParams = "FeatureEvent" Then 'These are subsets of Private SSS
                        sParams = ""
                        If Packet.Value("Event", "@@@") = "@@@" Then
                            Select Case iChr
                              Case evtCallInfo : Packet.Value("Event") = "CallInfo"
                              Case evtDND : Packet.Value("Event") = "DND"
                              ' Only the forward event names its first child primitive, which
                              ' becomes ForwardTo.
                              Case evtForward : Packet.Value("Event") = "Forward" : sParams = "ForwardTo"
                              Case evtMessage : Packet.Value("Event") = "Message"
                              Case Else
                                If Len(Packet.Value("Event")) = 0 Then Packet.Value("Event") = "FeatureEvent" & iChr
                            End Select
                        End If
                    ElseIf sParams = "AgentEvent" Then 'These are subsets of Private SSS
                        sParams = ""
                        If Packet.Value("Event", "@@@") = "@@@" Then
                            Select Case iChr
                              Case evtAgentBusy
                                Packet.Value("Event") = "AgentState" : Packet.Value("State") = "BUSY"
                              Case evtAgentLoggedOn
                                Packet.Value("Event") = "AgentState" : Packet.Value("State") = "AVAILABLE" : Packet.Value("Reason") = "LoggedIn"
                              Case evtAgentLoggedOff
                                Packet.Value("Event") = "AgentState" : Packet.Value("State") = "LOGGEDOUT"
                              Case evtAgentNotReady
                                ' For not-ready and ready events, the first child primitive is
                                ' named Agent, so it later gets the "A" prefix.
                                Packet.Value("Event") = "AgentState" : Packet.Value("State") = "BREAK" : sParams = "Agent"
                              Case evtAgentReady
                                Packet.Value("Event") = "AgentState" : Packet.Value("State") = "AVAILABLE" : Packet.Value("Reason") = "Normal" : sParams = "Agent"
                              Case evtAgentWrapup
                                Packet.Value("Event") = "AgentState" : Packet.Value("State") = "WRAPUP"
                              Case Else
                                If Len(Packet.Value("Event")) = 0 Then Packet.Value("Event") = "AgentState" : Packet.Value("State") = "Unknown"
                            End Select
                        End If

                    ElseIf sParams = "MaintEvent" Then 'These are subsets of Private SSS
                        sParams = ""
                        If Packet.Value("Event", "@@@") = "@@@" Then
                            Select Case iChr
                              Case evtInService
                                Packet.Value("Event") = "InService"
                              Case evtOutService
                                Packet.Value("Event") = "OutService"
                              Case Else
                                If Len(Packet.Value("Event")) = 0 Then Packet.Value("Event") = "MaintEvent" & iChr
                            End Select
                        End If
                    Else                        'Must return if strings should be retained
                        Select Case iChr
                          ' If the packet already has an AEvent value from a ROSE invoke, sParams
                          ' is cleared, so this element is not mapped again as a call event.
                          Case typCallEvent : sParams = "CallEvent" : If Packet.HasValue("AEvent") Then sParams = ""
                          ' A feature event found inside Args is not mapped as an event. Its stem
                          ' becomes Private and its first primitive is stored as Data in hex.
                          Case typFeatureEvent : If sStem = "Args" Then sStem = "Private" : sParams = "Data" Else sParams = "FeatureEvent"
                          Case typAgentEvent : sParams = "AgentEvent"
                          Case typMaintEvent : sParams = "MaintEvent"
                          Case typSolvimexEvent : sParams = "SolvimexEvent"
                          ' Each suffix is added to the current stem to form key names. For
                          ' example, a typCallingDevice element holding a typDevice primitive
                          ' gives the key "CallerTel".
                          Case typList : sSuffix = "Calls."
                          Case typCallingDevice : sSuffix = "Caller"
                          Case typCalledDevice : sSuffix = "Called"
                          Case typSubjectDevice : sSuffix = "Subject"
                          Case typRedirectionDevice : sSuffix = "Redirection"
                          Case typOriginatingDevice : sSuffix = "Origin"
                          Case typConnectionId : sSuffix = "Connection"
                          Case typCalls : sSuffix = "Calls"
                          Case typMonitorCrossRefId : sSuffix = "XRef"
                          Case typSnapshot
                          Case typPrivate7D : sSuffix = "Private"
                          Case typCSTAArgs : sSuffix = "Args"
                          Case &HA8 : sSuffix = "Dir"
                          ' For this tag the first character of the value is dropped before its
                          ' children are parsed, and the key stem is kept unchanged.
                          Case evtSolvimex : sSuffix = "" : sVal = Mid(sVal, 2)
                          Case typCorrelator : sSuffix = "Private"
                          ' The stem "PrivateDir" comes from a typPrivate7D element followed by an
                          ' &HA8 element. Its sequences name four positional primitives.
                          Case typSequence : If sStem = "PrivateDir" Then sParams = "Type,Device,Active,Id"
                          Case Else
                            ' An unmapped constructed tag adds its hex value and a dot to the
                            ' stem. For example, tag &HB0 gives the prefix "B0.".
                            sSuffix = Hex(iChr) & "."
                        End Select
                    End If
                End If
                ' The constructed value is parsed one level down. sParams is passed on as it
                ' stands, so names not used at this level go on to the children.
                ParseAsn(sVal, sStem & sSuffix, iLevel + 1, sParams, Packet)
            Else
                If Len(sParams) > 0 Then
                    ' sParams & "," gives even the last name a comma to stop at. For example,
                    ' "InvokeId,Function" yields InvokeId and leaves "Function"; the next
                    ' primitive yields Function and leaves "".
                    sParam = Left(sParams, InStr(sParams & ",", ",") - 1)
                    sParams = Mid(sParams, InStr(sParams & ",", ",") + 1)
                Else
                    Select Case iChr
                      ' Some tags are given a numeric type here (typShortInt) so that the numeric
                      ' decoder below reads them, since their own tag bits would not lead there.
                      Case typConnState : sParam = "ConnectionState" : iChr = typShortInt
                      Case typDevice, typDevice2 : sParam = "Tel"
                      Case typMonitorId : sParam = "Monitor"
                      ' Reasons of up to four bytes are read as numbers. Under the Connection stem
                      ' the name becomes DynamicId, so the number is stored without text mapping.
                      Case typReason : If iLen <= 4 Then sParam = "Reason" : iChr = typShortInt
                        If sStem = "Connection" Then sParam = "DynamicId"
                      ' A call id longer than four bytes is treated as a telephone string, not as
                      ' a number.
                      Case typCallId : sParam = "Id" : If iLen > 4 Then sParam = "Tel" : iChr = typString
                      Case typTrunk : sParam = "Trunk" : iChr = typShortInt
                      Case typAgent : sParam = "Agent"
                      Case typTime : sParam = "Time"
                      Case typMonitor : sParam = "Monitor"
                      Case typCause : sParam = "Cause"
                      Case typState : sParam = "State"
                      Case typCustom : sParam = "Definition" : sParams = "Value"
                      Case Else
                        ' Only the first unnamed primitive at a level gets "p" plus the count, for
                        ' example p0. Later ones reuse the previous name and are numbered by the
                        ' uniqueness scan, for example p02.
                        If Len(sParam) = 0 Then sParam = "p" & iParams
                        ' If the name carried over from the previous primitive is "Button", iChr 5
                        ' (typLongInt) sends the value to the numeric decoder.
                        If sParam = "Button" Then iChr = 5
                    End Select
                End If
                ' iParams counts every primitive at this level, named or not, so the "p" names
                ' show their position in the element.
                iParams = iParams + 1   'Count of params at this level
                If iChr = typAgent Then
                    vValue = sVal
                Else
                    ' Only the low five bits of the tag pick the decoding, so context tags such as
                    ' &H81 are read by their base type.
                    Select Case iChr And &H1F
                      Case typState, typShortInt, typLongInt, typEnum, typMonitorInt, typCause
NumericValue:
                        ' At most four bytes are read, high byte first, by joining hex digits. For
                        ' example, the bytes 01 2C give &h0 then &h12C, which is 300.
                        iLen = 0 : sVal = Left(sVal, 4)
                        While Len(sVal) <> 0
                            iLen = CLng("&h" & Hex(iLen) & Right("0" & Hex(AscW(sVal)), 2))
                            sVal = Mid(sVal, 2)
                        End While
                        ' Coded parameters are turned into text by GetCstaText. State becomes On
                        ' for any nonzero value and Off for zero, and every other name keeps the
                        ' number.
                        Select Case sParam 'Switch to CSTA method
                          Case "Cause", "Reason", "ConnectionState", "Function", "Error", "AEvent"
                            vValue = GetCstaText(sParam, iLen)
                          Case "State"
                            vValue = IIf(iLen <> 0, "On", "Off")
                          Case Else
                            vValue = iLen
                        End Select
                      Case typCustom
                        vValue = Trim(GetHex(sVal))
                      Case Else
                        If sParam = "Time" And Len(sVal) > 0 Then
                            ' The value is read as YYMMDDhhmmss and rebuilt as DD/MM/YY hh:mm:ss;
                            ' it is parsed in that fixed order, whatever the current culture.
                            vValue = DateTime.ParseExact(Mid(sVal, 5, 2) & "/" & Mid(sVal, 3, 2) & "/" & Left(sVal, 2) & " " & Mid(sVal, 7, 2) & ":" & Mid(sVal, 9, 2) & ":" & Mid(sVal, 11, 2), "dd/MM/yy HH:mm:ss", Globalization.CultureInfo.InvariantCulture)
                        ElseIf sParam = "Tel" Then
                            ' A first character below &H20 means the number is stored as raw
                            ' bytes, so it is shown in hex. Appending a space makes an empty value
                            ' test as &H20 and be stored as is.
                            If AscW(sVal & " ") < CTI_APP Then vValue = GetHex(sVal) Else vValue = sVal
                        Else
                            Select Case sParam
                              Case "AEvent", "Error"
                                ' AEvent and Error codes use the numeric decoder even when their
                                ' tag type is not numeric.
                                GoTo NumericValue
                              Case "Data"
                                vValue = GetHex(sVal)
                              Case Else
                                vValue = sVal
                            End Select
                        End If
                    End Select
                End If
                ' Agent values are stored with an "A" prefix. For example, an agent value of 1234
                ' becomes A1234.
                If sParam = "Agent" Then vValue = "A" & vValue
                ' The first free key is used: the name itself, then name2, name3 and so on. Two
                ' Tel values under Caller become CallerTel and CallerTel2. If all 1000 names are
                ' taken, the value is not stored. Reusing iChr as the counter is harmless because
                ' the next element reads a new tag.
                For iChr = 1 To 1000 'Scan for unique param name
                    sSuffix = sStem & sParam & IIf(iChr = 1, "", iChr)
                    If Packet.Value(sSuffix, "#") & "" = "#" Then
                        Packet.Value(sSuffix, True) = vValue
                        Exit For
                    End If
                Next
            End If
        Loop
        Exit Sub

DealError:
        DealError(Err.Description & "  @  ParseAsn")
        Resume Next
    End Sub

    ''' <summary>
    ''' The element is built as a tag character, a length character and the value text, with no
    ''' extra encoding.
    ''' </summary>
    Public Function csPack(ByVal iType As Integer, ByVal sValue As String, Optional ByVal minsize As Int32 = 0) As String
        On Error GoTo DealError
        'Pack simple data into CSTA format
        'This function makes is easier if packet(atom) format changes
        Dim iLen As Integer
        iLen = Len(sValue)
        csPack = ChrW(iType) & ChrW(iLen) & sValue
        Exit Function
DealError:
        DealError(Err.Description & "  @  csPack")
        Resume Next
    End Function

    ''' <summary>
    ''' The number is written high byte first as the minimum number of bytes, or padded to minsize
    ''' bytes. For example, 300 gives 01 2C, 300 with minsize 4 gives 00 00 01 2C, and 0 gives a
    ''' single 00.
    ''' </summary>
    Public Function csPack(ByVal iType As Integer, ByVal iValue As Long, Optional ByVal minsize As Int32 = 0) As String
        On Error GoTo DealError
        'Pack simple data into CSTA format
        'This function makes is easier if packet(atom) format changes
        Dim sValue As String, i As Long, iLen As Integer, j As Long
        sValue = ""
        j = iValue
        ' A minsize of -1 can never equal a length, so the loop is ended only by the quotient
        ' checks.
        If minsize = 0 Then minsize = -1
        While Len(sValue) <> minsize
            ' Int rounds down and the remainder is j minus i times 256, so each step takes off the
            ' lowest byte. For example, 300 gives quotient 1 and byte &H2C.
            i = Int(j / 256)
            sValue = ChrW(j - i * 256) & sValue
            ' Int rounds down, so a negative value reaches -1 and stops with two's-complement
            ' bytes: -1 packs as FF and -300 as FE D4, padded with FF to minsize.
            If i = -1 And Len(sValue) >= minsize Then Exit While
            j = i
            If j = 0 And minsize = -1 Then Exit While
        End While
        ' A negative value whose top byte looks positive gets a leading FF. For example, -200
        ' stops after one byte, &H38, and becomes FF 38.
        If iValue < 0 And AscW(sValue) < &H80 Then sValue = ChrW(&HFF) & sValue
        ' For example, 200 packs as C8, and under type 2 or 10 it becomes 00 C8.
        If iValue > 0 AndAlso (iType = 2 Or iType = 10) AndAlso AscW(sValue) >= &H80 Then sValue = ChrW(0) & sValue ' an INTEGER or ENUMERATED stays positive
        iLen = Len(sValue)
        csPack = ChrW(iType) & ChrW(iLen) & sValue
        Exit Function
DealError:
        DealError(Err.Description & "  @  csPack")
        Resume Next
    End Function

    ''' <summary>
    ''' Returns text for a known code in the named family; the family name is matched without regard
    ''' to case. Unknown ConnectionState codes give "x" and unknown AEvent codes give "EVENT-" plus
    ''' the code. Unknown Reason, Function and Cause codes, and any other family name such as Error,
    ''' fall through to Default2 and give the family name as passed plus the code, for example
    ''' "Reason-9".
    ''' </summary>
    Public Function GetCstaText(ByVal sType As String, ByVal iValue As Integer) As Object
        On Error GoTo DealError
        Select Case UCase(sType)
          Case "CONNECTIONSTATE"
            Select Case iValue
              Case 0 : Return "Idle"
              Case 1 : Return "Dialtone"
              Case 2 : Return "Ringing"
              Case 3 : Return "Connected"
              Case 4 : Return "Held"
              Case 5 : Return "Queuing"
              Case 6 : Return "Failed"
              Case Else : Return "x"
            End Select
          Case "REASON"
            Select Case iValue
              Case 1 : Return "Generic"
              Case 2 : Return "ServiceBusy"
              Case 3 : Return "ResourceBusy"
              Case 4 : Return "ResourceOutOfService"
              Case 5 : Return "NetworkBusy"
              Case 6 : Return "NetworkOutOfService"
              Case 7 : Return "OverallMonitorLimitExceeded"
              Case 8 : Return "ConferenceMemberLimitExceeded"
              Case Else : GoTo Default2
            End Select
          Case "FUNCTION"
            Select Case iValue
              Case fnAltCall : Return "Alternate"
              Case fnAnswer : Return "Answer"
              Case fnClearConn : Return "ClearConn"
              Case fnConference : Return "Conference"
              Case fnConsult : Return "Consult"
              Case fnDivert : Return "Divert"
              Case fnHold : Return "Hold"
              Case fnMakecall : Return "MakeCall"
              Case fnQuery : Return "Query"
              Case fnReconnect : Return "Reconnect"
              Case fnRetrieve : Return "Retrieve"
              Case fnSetFeature : Return "SetFeature"
              Case fnSendDTMF : Return "SendDtmf"
              Case fnEventReport : Return "EventReport"
              Case fnTransferBlind : Return "TransferBlind"
              Case fnTransfer : Return "Transfer"
              Case fnMonitorStart : Return "MonitorStart"
              Case fnMonitorStop : Return "MonitorStop"
              Case fnSnapshot : Return "Snapshot"
              Case fnDeflect : Return "Deflect"
              Case fnSetDisplay : Return "SetDisplay"
              Case fnGetDnd : Return "GetDnd"
              Case fnGetFwd : Return "GetFwd"
              Case fnEscape : Return "Escape"
              Case fnSystemStatus : Return "SystemStatus"
            End Select
          Case "AEVENT" 'CSTA Event codes
            Select Case iValue
              Case 2 : Return "CONFERENCED"
              Case 3 : Return "CLEARED"
              Case 4 : Return "RINGING"
              Case 5 : Return "DIVERTED"
              Case 6 : Return "CONNECTED"
              Case 7 : Return "DISCONNECTED"
              Case 8 : Return "HELD"
              Case 9 : Return "NETWORK"
              Case 10 : Return "DIALING"
              Case 11 : Return "QUEUED"
              Case 12 : Return "RETRIEVED"
              Case 13 : Return "DIALTONE"
              Case 14 : Return "TRANSFERRED"
              Case 101 : Return "CALLINFO"
              Case 102 : Return "DONOTDISTURB"
              Case 103 : Return "FORWARDED"
              Case 104 : Return "MESSAGEWAITING"
              Case 106 : Return "MICROPHONEMUTE"
              Case 107 : Return "SPEAKERMUTE"
              Case 201 : Return "LOGGEDON"
              Case 202 : Return "LOGGEDOFF"
              Case 203 : Return "NOTREADY"
              Case 204 : Return "READY"
              Case 205 : Return "WORKNOTREADY"
              Case 206 : Return "WORKREADY"
              Case 208 : Return "WORKINGAFTERCALL"
              Case 301 : Return "BACKINSERVICE"
              Case 302 : Return "OUTOFSERVICE"
              Case 401 : Return "DIRECTORY"
              Case Else : Return "EVENT-" & iValue
            End Select
          Case "CAUSE"
            Select Case iValue
              Case 9 : Return "CallForward"
              Case 5 : Return "CallCancelled"
              ' Cause 250 maps to an empty string, while -1 and 255 both give NormalClearing.
              Case 250 : Return ""
              Case -1, 255 : Return "NormalClearing"
              Case 15 : Return "BadDestination"
              Case 40 : Return "NetworkSignal"
              Case 46 : Return "Conference"
              Case 8 : Return "CallForward"
              Case 0 : Return "All"
              Case 16 : Return "Busy"
              ' Cause 17 has no return of its own, so it falls through to Default2 and gives
              ' "Cause-17".
              Case 17
              Case 1 : Return "ActiveMonitor"
              Case 2 : Return "Alternate"
              Case 35 : Return "Blocked"
              Case 3 : Return "Busy"
              Case 4 : Return "CallBack"
              Case 11 : Return "CallPickup"
              Case 12 : Return "CampOn"
              Case 37 : Return "Consultation"
              Case 63 : Return "Conference"
              Case 13 : Return "DestNotObtainable"
              Case 38 : Return "Distributed"
              Case 14 : Return "DoNotDisturb"
              Case 42 : Return "EnteringDistribution"
              Case 68 : Return "Intrude"
              Case 44 : Return "MakeCall"
              Case 22 : Return "NewCall"
              Case 23 : Return "NoAvailableAgents"
              Case 48 : Return "NormalClearing"
              Case 50 : Return "NumberChanged"
              Case 26 : Return "Overflow"
              Case 24 : Return "Override"
              Case 25 : Return "Park"
              Case 27 : Return "Recall"
              Case 28 : Return "Redirected"
              Case 29 : Return "ReorderTone"
              Case 31 : Return "SilentMonitor"
              Case 52 : Return "SingleStepTransfer"
              Case 32 : Return "Transfer"
              Case 33 : Return "TrunksBusy"
              Case 36 : Return "Consultation"
              Case 78 : Return "Normal"
              Case Else : GoTo Default2
            End Select
        End Select
' Reached by GoTo or by falling out of the Select. The family name is returned in the case it was
' given, not in upper case.
Default2:
        Return sType & "-" & iValue
DealError:
        DealError(Err.Description & "  @  GetCause")
        Resume Next
    End Function

End Module 'CSTA
