' Declares the numbers, native entry points and data layouts used to drive the telephony library
' in CteApi.dll from Visual Basic, plus one helper that turns codes into text. Each request goes
' out through a Declare function and returns a Short result, which the caller checks against
' MS_OKAY and the ME_, MS_ and MW_ codes. Many requests also return a transaction number through a
' ByRef Integer, and response structures such as tCCAgentLoginResp carry a transactionId field of
' the same type. Events come back to a Delegate_EventMsgHandler registered with mlOnEventMsg as a
' tVbEventMessage: EVENT_TYPE_MASK splits its eventType into a group base in the high byte and an
' index in the low byte. Its 2000-byte payload is large enough for the event structures below, and
' the _Size constants record their packed byte counts.
Imports System
Imports System.Runtime.InteropServices
Imports System.Text

''' <summary>
''' As a Module, every constant, structure, Declare and function here is shared and can be used from
''' the rest of the project without a CteApi qualifier.
''' </summary>
Module CteApi

#Region "Class Definitions"
    ''' <summary>
    ''' Packet type values; they fit the Byte pktType field of tVbEventMessage and tEventMsg, which
    ''' is where such a value is compared.
    ''' </summary>
    Public Const PT_COMMAND As Integer = &H1
    Public Const PT_RESPONSE As Integer = &H2
    Public Const PT_EVENT As Integer = &H3

    ''' <summary>
    ''' 255 is the largest value a Byte holds, so this constant can be passed as the Byte msgClass
    ''' of mlOnEventMsg, or compared with a Byte eventClass, without losing bits.
    ''' </summary>
    Public Const MC_DEFAULT As Integer = 255
#End Region

#Region "Trace Utilities Constants"
    ''' <summary>
    ''' Codes 1 to 3, declared as Short like the fields of tVbEventInfo.
    ''' </summary>
    Public Const VB_EVENT_INFO As Short = 1
    Public Const VB_EVENT_DATA As Short = 2
    Public Const VB_EVENT_MESSAGE As Short = 3

#End Region

#Region "Return Code Class Definitions"
    ' Error Base.
    Public Const CTE_ERROR_BASE As Integer = &H0

    ' Status Base.

    Public Const CTE_STATUS_BASE As Integer = &H400

    ' Warning Base.

    Public Const CTE_WARNING_BASE As Integer = &HA00

    ' Warning Range.

    Public Const CTE_WARNING_RANGE As Integer = &HFF
#End Region

#Region " Return Code Definitions "
    ' Status/Error Macros

    Public Const MS_OKAY As Integer = (CTE_ERROR_BASE + 0)
    ''' <summary>
    ''' Each error code is CTE_ERROR_BASE plus an offset, and that base is 0, so each code equals
    ''' its offset; this is why cteGetText's FAILURE branch can test bare numbers, for example
    ''' ME_TIMEOUT is 0 + 96 = 96 and maps to "Timeout". All error codes lie from 0 to 255, well
    ''' below CTE_STATUS_BASE (1024). Some offsets have no name, among them 25, 77 to 79, 90 to 95
    ''' and 132 to 223, so a returned value in those gaps matches none of these constants.
    ''' </summary>
    Public Const ME_CTE_NOT_INSTALLED As Integer = (CTE_ERROR_BASE + 1)
    ''' <summary>
    ''' The Declare functions return Short while these constants are Integer; VB widens the Short
    ''' for the comparison, so a result of 2 equals ME_NOT_SUPPORTED without any cast.
    ''' </summary>
    Public Const ME_NOT_SUPPORTED As Integer = (CTE_ERROR_BASE + 2)
    Public Const ME_BAD_PARAMETER As Integer = (CTE_ERROR_BASE + 3)
    Public Const ME_INVALID_CLASS As Integer = (CTE_ERROR_BASE + 4)
    Public Const ME_NOT_ACQUIRED As Integer = (CTE_ERROR_BASE + 5)
    Public Const ME_NOT_REGISTERED As Integer = (CTE_ERROR_BASE + 6)
    Public Const ME_ALREADY_REGISTERED As Integer = (CTE_ERROR_BASE + 7)
    Public Const ME_ALREADY_ACTIVE As Integer = (CTE_ERROR_BASE + 8)
    Public Const ME_COMMAND_FAILED As Integer = (CTE_ERROR_BASE + 9)
    Public Const ME_ALREADY_ACQUIRED As Integer = (CTE_ERROR_BASE + 10)
    Public Const ME_SESSION_SUSPENDED As Integer = (CTE_ERROR_BASE + 11)
    Public Const ME_SESSION_REJECTED As Integer = (CTE_ERROR_BASE + 12)
    Public Const ME_BAD_BITFIELD As Integer = (CTE_ERROR_BASE + 13)
    Public Const ME_INVALID_DEVID As Integer = (CTE_ERROR_BASE + 14)
    Public Const ME_INVALID_CALLID As Integer = (CTE_ERROR_BASE + 15)
    Public Const ME_NO_MEMORY As Integer = (CTE_ERROR_BASE + 16)
    Public Const ME_NO_AVAIL_DEVID As Integer = (CTE_ERROR_BASE + 17)
    Public Const ME_NOT_MONITORED As Integer = (CTE_ERROR_BASE + 18)
    Public Const ME_ALREADY_MONITORED As Integer = (CTE_ERROR_BASE + 19)
    Public Const ME_DEVICE_NOT_RESPONDING As Integer = (CTE_ERROR_BASE + 20)
    Public Const ME_FEAT_CODE_IN_USE As Integer = (CTE_ERROR_BASE + 21)
    Public Const ME_TOO_MANY_REGISTERED As Integer = (CTE_ERROR_BASE + 22)
    Public Const ME_NO_DIALPAD As Integer = (CTE_ERROR_BASE + 23)
    Public Const ME_NO_DISPLAY_BUTTONS As Integer = (CTE_ERROR_BASE + 24)
    Public Const ME_FEAT_CODE_TABLE_FULL As Integer = (CTE_ERROR_BASE + 26)
    Public Const ME_FEAT_CODE_TABLE_BUSY As Integer = (CTE_ERROR_BASE + 27)
    Public Const ME_FEAT_CODE_NOT_ASSIGNED As Integer = (CTE_ERROR_BASE + 28)
    Public Const ME_NO_FEAT_CODE_MEMORY As Integer = (CTE_ERROR_BASE + 29)
    Public Const ME_FEAT_CODE_CAN_STEAL As Integer = (CTE_ERROR_BASE + 30)
    Public Const ME_SESSION_RELEASED As Integer = (CTE_ERROR_BASE + 31)
    Public Const ME_DEST_NOT_RESPONDING As Integer = (CTE_ERROR_BASE + 32)
    Public Const ME_MAKE_CALL_FAILED As Integer = (CTE_ERROR_BASE + 33)
    Public Const ME_CALL_COLLISION As Integer = (CTE_ERROR_BASE + 34)
    Public Const ME_OWN_DN As Integer = (CTE_ERROR_BASE + 35)
    Public Const ME_NO_LINES As Integer = (CTE_ERROR_BASE + 36)
    Public Const ME_LINE_ACTIVE_HERE As Integer = (CTE_ERROR_BASE + 37)
    Public Const ME_TOO_MANY_DIGITS As Integer = (CTE_ERROR_BASE + 38)
    Public Const ME_BAD_CALLID_STATE As Integer = (CTE_ERROR_BASE + 39)
    Public Const ME_NO_CALL_APPEARANCE As Integer = (CTE_ERROR_BASE + 40)
    Public Const ME_ALREADY_ANSWERED As Integer = (CTE_ERROR_BASE + 41)
    Public Const ME_CONF_ALREADY_ACTIVE As Integer = (CTE_ERROR_BASE + 42)
    Public Const ME_CALL_PARKED As Integer = (CTE_ERROR_BASE + 43)
    Public Const ME_CONF_NOT_ALLOWED As Integer = (CTE_ERROR_BASE + 44)
    Public Const ME_CONF_FAILED As Integer = (CTE_ERROR_BASE + 45)
    Public Const ME_HOLD_FAILED As Integer = (CTE_ERROR_BASE + 46)
    Public Const ME_UNHOLD_FAILED As Integer = (CTE_ERROR_BASE + 47)
    Public Const ME_DISCONNECT_FAILED As Integer = (CTE_ERROR_BASE + 48)
    Public Const ME_SPLIT_FAILED As Integer = (CTE_ERROR_BASE + 49)
    Public Const ME_DIAL_FAILED As Integer = (CTE_ERROR_BASE + 50)
    Public Const ME_CALL_NOT_EXTERNAL As Integer = (CTE_ERROR_BASE + 51)
    Public Const ME_NO_LINE_APPEARANCE As Integer = (CTE_ERROR_BASE + 52)
    Public Const ME_BAD_DN As Integer = (CTE_ERROR_BASE + 53)
    Public Const ME_QUERY_FAILED As Integer = (CTE_ERROR_BASE + 54)
    Public Const ME_FAR_END_HOLD As Integer = (CTE_ERROR_BASE + 55)
    Public Const ME_BAD_FEATURE_STATE As Integer = (CTE_ERROR_BASE + 56)
    Public Const ME_ALREADY_BLOCKING As Integer = (CTE_ERROR_BASE + 57)
    Public Const ME_NO_SYSTEM_SUPPORT As Integer = (CTE_ERROR_BASE + 58)
    Public Const ME_BAD_RINGAGAIN_OFFERID As Integer = (CTE_ERROR_BASE + 59)
    Public Const ME_ALREADY_FORWARDED As Integer = (CTE_ERROR_BASE + 60)
    Public Const ME_NOT_FORWARDED As Integer = (CTE_ERROR_BASE + 61)
    Public Const ME_INCOMING_ONLY As Integer = (CTE_ERROR_BASE + 62)
    Public Const ME_NO_LINE_ACTIVE As Integer = (CTE_ERROR_BASE + 63)
    Public Const ME_MUTE_NOT_ENABLED As Integer = (CTE_ERROR_BASE + 64)
    Public Const ME_NO_DISA_APPEARANCE As Integer = (CTE_ERROR_BASE + 65)
    Public Const ME_DISABLE_SET_FAILED As Integer = (CTE_ERROR_BASE + 66)
    Public Const ME_ENABLE_SET_FAILED As Integer = (CTE_ERROR_BASE + 67)
    Public Const ME_MWI_TABLE_FULL As Integer = (CTE_ERROR_BASE + 68)
    Public Const ME_PROMPT_TABLE_FULL As Integer = (CTE_ERROR_BASE + 69)
    Public Const ME_PROMPT_REJECTED As Integer = (CTE_ERROR_BASE + 70)
    Public Const ME_DATA_INVALID As Integer = (CTE_ERROR_BASE + 71)
    Public Const ME_CALLS_DISALLOWED As Integer = (CTE_ERROR_BASE + 72)
    Public Const ME_BAD_ILG_CALL_STATE As Integer = (CTE_ERROR_BASE + 73)
    Public Const ME_NO_FREE_INTERCOMS As Integer = (CTE_ERROR_BASE + 74)
    Public Const ME_REQUEST_DENIED As Integer = (CTE_ERROR_BASE + 75)
    Public Const ME_NO_FREE_DN As Integer = (CTE_ERROR_BASE + 76)
    Public Const ME_NO_OVERRIDE As Integer = (CTE_ERROR_BASE + 80)
    Public Const ME_OVERRIDE_FAILED As Integer = (CTE_ERROR_BASE + 81)
    Public Const ME_OVERRIDE_ALREADY_SET As Integer = (CTE_ERROR_BASE + 82)
    Public Const ME_OVERRIDE_NO_CALLS As Integer = (CTE_ERROR_BASE + 83)
    Public Const ME_OVERRIDE_NO_FREE_IC As Integer = (CTE_ERROR_BASE + 84)
    Public Const ME_CTE_NOT_READY As Integer = (CTE_ERROR_BASE + 85)
    Public Const ME_INVALID_LINE As Integer = (CTE_ERROR_BASE + 86)
    Public Const ME_INVALID_APPL_PASSWORD As Integer = (CTE_ERROR_BASE + 87)
    Public Const ME_INVALID_SERVER_PASSWORD As Integer = (CTE_ERROR_BASE + 88)
    Public Const ME_NO_DISC_SUP_ON_LINES As Integer = (CTE_ERROR_BASE + 89)
    Public Const ME_TIMEOUT As Integer = (CTE_ERROR_BASE + 96)
    Public Const ME_QUEUE_FLUSHED As Integer = (CTE_ERROR_BASE + 97)
    Public Const ME_DND_TIMEOUT As Integer = (CTE_ERROR_BASE + 98)
    Public Const ME_CONNECT_FAILED As Integer = (CTE_ERROR_BASE + 99)
    Public Const ME_SESSION_NOT_SUPPORTED As Integer = (CTE_ERROR_BASE + 100)
    Public Const ME_CTX_PARK_DENIED As Integer = (CTE_ERROR_BASE + 101)
    Public Const ME_CALL_PARK_DENIED As Integer = (CTE_ERROR_BASE + 102)
    Public Const ME_CALL_PARK_FULL As Integer = (CTE_ERROR_BASE + 103)
    Public Const ME_NO_CALL_PARKED As Integer = (CTE_ERROR_BASE + 104)
    Public Const ME_PAGE_DENIED As Integer = (CTE_ERROR_BASE + 105)
    Public Const ME_PAGING_BUSY As Integer = (CTE_ERROR_BASE + 106)
    Public Const ME_CALL_PICKUP_DENIED As Integer = (CTE_ERROR_BASE + 107)
    Public Const ME_CALL_CAMP_DENIED As Integer = (CTE_ERROR_BASE + 108)
    Public Const ME_ALREADY_PARKED As Integer = (CTE_ERROR_BASE + 109)
    Public Const ME_BAD_PARK_CODE As Integer = (CTE_ERROR_BASE + 110)
    Public Const ME_BAD_PARK_CODE_PREFIX As Integer = (CTE_ERROR_BASE + 111)
    Public Const ME_DEST_BUSY As Integer = (CTE_ERROR_BASE + 112)
    Public Const ME_DEST_OUT_OF_SERVICE As Integer = (CTE_ERROR_BASE + 113)
    Public Const ME_MAX_CALLDATA As Integer = (CTE_ERROR_BASE + 114)
    Public Const ME_NO_CALLDATA As Integer = (CTE_ERROR_BASE + 115)
    ''' <summary>
    ''' The codes from 224 to 230 and from 250 to 255 sit at the top of the 0 to 255 error range,
    ''' and cteGetText has a label for each of them.
    ''' </summary>
    Public Const ME_SERVER_BUSY As Integer = (CTE_ERROR_BASE + 128)
    Public Const ME_DN_IN_USE As Integer = (CTE_ERROR_BASE + 129)
    Public Const ME_DN_TABLE_FULL As Integer = (CTE_ERROR_BASE + 130)
    Public Const ME_DN_ACTIVE As Integer = (CTE_ERROR_BASE + 131)
    Public Const ME_SERVER_NOT_FOUND As Integer = (CTE_ERROR_BASE + 224)
    Public Const ME_BAD_SERVER_CONNECTION As Integer = (CTE_ERROR_BASE + 225)
    Public Const ME_RESPONSE_TIMEOUT As Integer = (CTE_ERROR_BASE + 226)
    Public Const ME_CLIENT_RESOURCE_ERROR As Integer = (CTE_ERROR_BASE + 227)
    Public Const ME_BAD_PACKET_TYPE As Integer = (CTE_ERROR_BASE + 228)
    Public Const ME_CONNECTION_DISALLOWED_BY_USER As Integer = (CTE_ERROR_BASE + 229)
    Public Const ME_SHUTDOWN_PENDING As Integer = (CTE_ERROR_BASE + 230)
    Public Const ME_NOT_FOUND As Integer = (CTE_ERROR_BASE + 250)
    Public Const ME_NO_EVENT As Integer = (CTE_ERROR_BASE + 251)
    Public Const ME_NO_BUFFER_MEMORY As Integer = (CTE_ERROR_BASE + 252)
    Public Const ME_QUEUE_OVERFLOW As Integer = (CTE_ERROR_BASE + 253)
    Public Const ME_NO_STATE_MEMORY As Integer = (CTE_ERROR_BASE + 254)
    ''' <summary>
    ''' 255 is the highest error code, CTE_ERROR_BASE + 255, the last value below the &amp;H100
    ''' boundary.
    ''' </summary>
    Public Const ME_NO_HEAP_MEMORY As Integer = (CTE_ERROR_BASE + 255)

    '   Status Code definitions.

    Public Const MS_QUEUE_EMPTY As Integer = (CTE_STATUS_BASE + 0)

    ' Warning Code definitions.
    Public Const MW_STRING_TRUNCATED As Integer = (CTE_WARNING_BASE + 0)
    ''' <summary>
    ''' Warnings are CTE_WARNING_BASE (&amp;HA00, 2560) plus an offset bounded by CTE_WARNING_RANGE
    ''' (&amp;HFF), so warning codes run from 2560 to 2815; MW_DEST_BUSY is 2560 + 1 = 2561. These
    ''' fit in a Short, so a Declare result can carry them, but cteGetText's FAILURE branch has no
    ''' Case for them and returns typ &amp; "-" &amp; 2561.
    ''' </summary>
    Public Const MW_DEST_BUSY As Integer = (CTE_WARNING_BASE + 1)
    Public Const MW_DEST_OUT_OF_SERVICE As Integer = (CTE_WARNING_BASE + 2)
    Public Const MW_DND_ALREADY_ON As Integer = (CTE_WARNING_BASE + 3)
    Public Const MW_DND_ALREADY_OFF As Integer = (CTE_WARNING_BASE + 4)
    Public Const MW_COLLECTING_DIGITS As Integer = (CTE_WARNING_BASE + 5)
    Public Const MW_TONE_INTERRUPTED As Integer = (CTE_WARNING_BASE + 6)
    Public Const MW_TIMER_FAILED As Integer = (CTE_WARNING_BASE + 7)
    Public Const MW_CLID_NOT_AVAILABLE As Integer = (CTE_WARNING_BASE + 8)
    Public Const MW_ALREADY_ALERTING As Integer = (CTE_WARNING_BASE + 9)
    Public Const MW_CONFERENCE As Integer = (CTE_WARNING_BASE + 10)
    Public Const MW_SWCA_CALL_PARKED As Integer = (CTE_WARNING_BASE + 11)

#End Region

#Region "Version Comaptibility"
    Public Const CTE_COMPATIBILITY_FLAG As String = "4"
#End Region

#Region "Event and Message Definitions"
    '   Size Constants.

    Public Const CTE_EVT_NOTIFICATION As Short = &H8EA

#Region " Size definitions "
    ''' <summary>
    ''' Lengths, in characters, of fixed-size text fields. The structures below use several of them
    ''' as SizeConst, so each marshaled array is exactly this long; the dn of tDeviceInfo, for
    ''' example, is DN_SIZE (26). Changing a size changes every structure that uses it and the byte
    ''' count its _Size constant records.
    ''' </summary>
    Public Const DN_SIZE As Short = 26
    ''' <summary>
    ''' INTERNAL_DN_SIZE (8), not DN_SIZE (26), sizes rejectingDn in tCpRejectEvt, setDn in
    ''' tCCAgentLoginResp and the label and madnActiveLocation fields of tDnCallInfoItem.
    ''' </summary>
    Public Const INTERNAL_DN_SIZE As Short = 8
    Public Const LDN_SIZE As Short = 32
    ''' <summary>
    ''' Width of tDeviceInfo.type. Every M_DEV_TYPE_ string is shorter; the longest is 12
    ''' characters.
    ''' </summary>
    Public Const DEVICE_TYPE_SIZE As Short = 16
    Public Const FEATURE_CODE_SIZE As Short = 6
    Public Const VERSION_SIZE As Short = 40
    Public Const DIAL_DN_SIZE As Short = 26
    Public Const DN_NAME_SIZE As Short = 26
    Public Const DIGITS_SIZE As Short = 256
    Public Const APPL_NAME_SIZE As Short = 32
    Public Const APPL_PASSWORD_SIZE As Short = 17
    Public Const Int16_APPL_NAME_SIZE As Short = 8
    Public Const APPL_DATA_SIZE As Short = 5
    ''' <summary>
    ''' Sizes the dnisDigits array of tQueryCall at 11 characters, which is part of the 542 bytes in
    ''' tQueryCall_Size.
    ''' </summary>
    Public Const DNIS_SIZE As Short = 11
    Public Const CALL_FACILITY_SIZE As Short = 26
    Public Const DEST_DN_SIZE As Short = 26
    Public Const PARK_CODE_SIZE As Short = 4
    Public Const DISPLAY_SIZE As Short = 17
    Public Const PROMPT_SIZE As Short = 17
    Public Const TRANSIENT_SIZE As Short = 17
    Public Const SOFTKEY_SIZE As Short = 17
    Public Const SERVER_NAME_SIZE As Short = 32
    Public Const SERVER_PASSWORD_SIZE As Short = 17
    Public Const SYS_VERSION_SIZE As Short = 40
    Public Const KSU_ID_STRING_SIZE As Short = 10
    Public Const KSU_VERSION_STRING_SIZE As Short = 6
    Public Const KSU_INFO_STRING_SIZE As Short = 20
    Public Const KSU_LABEL_STRING_SIZE As Short = 9
    Public Const KSU_HW_ID_STRING_SIZE As Short = 13
    Public Const CTI_DEVICE_NAME_SIZE As Short = 20
    Public Const FEATURE_TEXT_SIZE As Short = 8
    Public Const BUTTON_LABEL_SIZE As Short = 32
    Public Const LINE_POOL_STRING_SIZE As Short = 2
    Public Const PLATFORM_INFO_SIZE As Short = 32

    Public Const HARDWARE_ID_SIZE As Short = 5
    Public Const TERMINAL_NAME_SIZE As Short = 8

    Public Const MAILBOX_ID_SIZE As Short = 8
    Public Const MAILBOX_PASSWORD_SIZE As Short = 9

    Public Const MAX_DISPLAY_WIDTH As Short = 33
    Public Const CC_AGENT_ID_SIZE As Short = 9
    Public Const CC_AGENT_PW_SIZE As Short = 9
    Public Const MAX_CLIENT_NAME_SIZE As Short = 32
    Public Const MACHINE_NAME_SIZE As Short = 32
    Public Const IP_ADDRESS_SIZE As Short = 16
    Public Const DOMAIN_USER_SIZE As Short = 32
    ''' <summary>
    ''' The 2048 list sizes are Short values well below the Short limit of 32767, so they fit the
    ''' Short deviceListSize argument of mbGetDeviceListEx.
    ''' </summary>
    Public Const MAX_DEVICE_LIST_SIZE As Short = 2048
    Public Const MAX_CLIENT_LIST_SIZE As Short = 2048
    Public Const MACHINE_IDENTIFIER_SIZE As Short = 17
    Public Const MAX_DN_LIST_SIZE As Short = 2048
    Public Const CC_SKILLSET_LIST_SIZE As Short = 100

    Public Const MAX_CC_ACTIVITY_CODE_ID_SIZE As Short = 17
    Public Const CC_ACTIVITY_CODE_LIST_SIZE As Short = 50

    ''' <summary>
    ''' MAX_TELEVENT_SIZE - 48 gives the 2000-element length of tData.Data and tEventMsg.Data, so
    ''' changing this constant changes the payload length of both.
    ''' </summary>
    Public Const MAX_TELEVENT_SIZE As Short = 2048

    ''' <summary>
    ''' Sets the fixed length of tHuntGroupList.huntGroup, so a single list holds at most 30 hunt
    ''' groups.
    ''' </summary>
    Public Const MAX_NUM_OF_HUNT_GROUPS As Short = 30
    Public Const MAX_SWITCH_LANGUAGES As Short = 20

    Public Const APPL_TAG_SIZE As Short = 4
    Public Const MAX_RETURN_CODE_STR_SIZE As Short = 40
#End Region


#Region "Event Type Encoding"


    'Event Type Encoding
    Public Const EVENT_TYPE_MASK As Short = &HFF00S
    ''' <summary>
    ''' Event groups live in the high byte of an eventType, so eventType And EVENT_TYPE_MASK
    ''' (&amp;HFF00) gives the group and the low byte is the event's index within it. For example,
    ''' MAKE_CALL_RESP is &amp;H200 + 26 = &amp;H21A, and masking it gives &amp;H200,
    ''' RESPONSE_EVENT. Because the low byte holds at most 255, each group has room for 256 indexes.
    ''' </summary>
    Public Const CP_EVENT As Short = &H0
    Public Const RESPONSE_EVENT As Short = &H200
    Public Const SESSION_EVENT As Short = &H300

    Public Const SYSTEM_EVENT As Short = &H400
    Public Const DEVICE_EVENT As Short = &H500

    Public Const APPLICATION_EVENT As Short = &H600
    Public Const VOICE_EVENT As Short = &H700
    Public Const FAX_EVENT As Short = &H800
    Public Const SPM_EVENT As Short = &H900
    ''' <summary>
    ''' AGENT_EVENT (&amp;H1000) does not follow SPM_EVENT (&amp;H900) by one step, but its low byte
    ''' is zero, so masking still works: CCAGENTSTATEEVT (&amp;H1008) masks back to &amp;H1000.
    ''' </summary>
    Public Const AGENT_EVENT As Short = &H1000
#End Region

#Region "CP Event Type Definitions."

    ' Defines Computer Telephony Event Constants.
    Public Const CP_CONFERENCE As Short = (CP_EVENT + 0)
    ''' <summary>
    ''' CP_EVENT is 0, so each call-processing event value equals its offset; CP_CONNECTED is 2 and
    ''' masks to group 0. The offsets run without gaps from 0 to 25.
    ''' </summary>
    Public Const CP_SPLIT_CONFERENCE_CALL As Short = (CP_EVENT + 1)
    Public Const CP_CONNECTED As Short = (CP_EVENT + 2)
    Public Const CP_DIGIT As Short = (CP_EVENT + 3)
    Public Const CP_DISA_PASSWORD As Short = (CP_EVENT + 4)
    Public Const CP_DISCONNECT As Short = (CP_EVENT + 5)
    Public Const CP_HOLD As Short = (CP_EVENT + 6)
    Public Const CP_NOTIFY As Short = (CP_EVENT + 7)
    Public Const CP_OFFERED As Short = (CP_EVENT + 8)
    Public Const CP_CALL_INFO As Short = (CP_EVENT + 9)
    Public Const CP_ORIGINATED As Short = (CP_EVENT + 10)
    Public Const CP_TRANSFER As Short = (CP_EVENT + 11)
    Public Const CP_TRANSFER_IMMED As Short = (CP_EVENT + 12)
    Public Const CP_UNHOLD As Short = (CP_EVENT + 13)
    Public Const CP_ORIGINATED_INFO As Short = (CP_EVENT + 14)
    Public Const CP_REJECT As Short = (CP_EVENT + 15)
    Public Const CP_INITIATED As Short = (CP_EVENT + 16)
    Public Const CP_TRANSFER_COMPLETE As Short = (CP_EVENT + 17)
    Public Const CP_FAR_HOLD As Short = (CP_EVENT + 18)
    Public Const CP_FAR_UNHOLD As Short = (CP_EVENT + 19)
    Public Const CP_OVERRIDE_PASSWORD As Short = (CP_EVENT + 20)
    Public Const CP_RESTRICTED_LINE As Short = (CP_EVENT + 21)
    Public Const CP_DNIS_INFO As Short = (CP_EVENT + 22)

    Public Const CP_CALL_FORWARD As Short = (CP_EVENT + 23)
    Public Const CP_MUTE_STATUS As Short = (CP_EVENT + 24)
    Public Const CP_FAREND_STATUS As Short = (CP_EVENT + 25)

#End Region

#Region "Response Event Definitions."
    ' Defines Computer Telephony Response Constants.
    Public Const ACCEPT_SESSION_RESP As Short = RESPONSE_EVENT + 0
    ''' <summary>
    ''' Response values are RESPONSE_EVENT (&amp;H200) plus offsets from 0 to 105 with gaps; no
    ''' constant holds offset 52 or offsets 55 to 67, for example. Every offset stays below
    ''' &amp;H100, so each value masks back to &amp;H200; ACQUIRE_RESP is &amp;H200 + 7 = &amp;H207.
    ''' </summary>
    Public Const ADD_DN_CALL_BACK_RESP As Short = RESPONSE_EVENT + 1
    Public Const ADD_FEATURE_CALL_BACK_RESP As Short = RESPONSE_EVENT + 2
    Public Const ADD_FEATURE_CALL_BACK_NAME_RESP As Short = RESPONSE_EVENT + 3
    Public Const ANSWER_CALL_RESP As Short = RESPONSE_EVENT + 4
    Public Const PICKUP_CALL_BY_CALL_ID_RESP As Short = RESPONSE_EVENT + 5
    Public Const CONTINUE_SESSION_RESP As Short = RESPONSE_EVENT + 6
    Public Const ACQUIRE_RESP As Short = RESPONSE_EVENT + 7
    Public Const RELEASE_RESP As Short = RESPONSE_EVENT + 8
    Public Const CREATE_FEATURE_ID_RESP As Short = RESPONSE_EVENT + 9
    Public Const DELETE_DN_CALL_BACK_RESP As Short = RESPONSE_EVENT + 10
    Public Const DELETE_FEATURE_CALL_BACK_RESP As Short = RESPONSE_EVENT + 11
    Public Const DELETE_FEATURE_CALL_BACK_NAME_RESP As Short = RESPONSE_EVENT + 12
    Public Const DEREGISTER_APPLICATION_RESP As Short = RESPONSE_EVENT + 13
    Public Const DEREGISTER_FEATURE_RESP As Short = RESPONSE_EVENT + 14
    Public Const DEREGISTER_SERVICE_RESP As Short = RESPONSE_EVENT + 15
    Public Const DISABLE_CALL_FORWARD_RESP As Short = RESPONSE_EVENT + 16
    Public Const DISABLE_MUTE_RESP As Short = RESPONSE_EVENT + 17
    Public Const DISCONNECT_CALL_RESP As Short = RESPONSE_EVENT + 18
    Public Const ENABLE_CALL_FORWARD_RESP As Short = RESPONSE_EVENT + 19
    Public Const ENABLE_MUTE_RESP As Short = RESPONSE_EVENT + 20
    Public Const GET_FEATURE_INSTANCE_RESP As Short = RESPONSE_EVENT + 21
    Public Const HOLD_CALL_RESP As Short = RESPONSE_EVENT + 22
    Public Const INTERCEPT_KEYS_BEGIN_RESP As Short = RESPONSE_EVENT + 23
    Public Const INTERCEPT_KEYS_END_RESP As Short = RESPONSE_EVENT + 24
    Public Const JOIN_CALLS_RESP As Short = RESPONSE_EVENT + 25
    Public Const MAKE_CALL_RESP As Short = RESPONSE_EVENT + 26
    Public Const MONITOR_DEVICE_BEGIN_RESP As Short = RESPONSE_EVENT + 27
    Public Const MONITOR_DEVICE_END_RESP As Short = RESPONSE_EVENT + 28
    Public Const PLAY_TONE_RESP As Short = RESPONSE_EVENT + 29
    Public Const QUERY_VOICE_PATH_RESP As Short = RESPONSE_EVENT + 30
    Public Const QUERY_CALL_RESP As Short = RESPONSE_EVENT + 31
    Public Const QUERY_DEVICE_RESP As Short = RESPONSE_EVENT + 32
    Public Const QUERY_SERVER_VERSION_RESP As Short = RESPONSE_EVENT + 33
    Public Const QUERY_SWITCH_INFO_RESP As Short = RESPONSE_EVENT + 34
    Public Const QUERY_SWITCH_TIME_RESP As Short = RESPONSE_EVENT + 35
    Public Const REDIRECT_CALL_RESP As Short = RESPONSE_EVENT + 36
    Public Const REGISTER_APPLICATION_RESP As Short = RESPONSE_EVENT + 37
    Public Const REGISTER_FEATURE_RESP As Short = RESPONSE_EVENT + 38
    Public Const REGISTER_SERVICE_RESP As Short = RESPONSE_EVENT + 39
    Public Const SET_DEVICE_MODE_RESP As Short = RESPONSE_EVENT + 40
    Public Const SET_DO_NOT_DISTURB_RESP As Short = RESPONSE_EVENT + 41
    Public Const SET_KEY_INDICATOR_RESP As Short = RESPONSE_EVENT + 42
    Public Const SPLIT_CONFERENCE_CALL_RESP As Short = RESPONSE_EVENT + 43
    Public Const START_SESSION_RESP As Short = RESPONSE_EVENT + 44
    Public Const STOP_SESSION_RESP As Short = RESPONSE_EVENT + 45
    Public Const TRANSFER_CALL_RESP As Short = RESPONSE_EVENT + 46
    Public Const TRANSMIT_DIGITS_RESP As Short = RESPONSE_EVENT + 47
    Public Const UNHOLD_CALL_RESP As Short = RESPONSE_EVENT + 48
    Public Const UPDATE_CALL_INFO_RESP As Short = RESPONSE_EVENT + 49
    Public Const WRITE_AND_STOP_SESSION_RESP As Short = RESPONSE_EVENT + 50
    Public Const WRITE_DISPLAY_RESP As Short = RESPONSE_EVENT + 51

    Public Const CONNECT_CALLS_RESP As Short = RESPONSE_EVENT + 53
    Public Const REGISTER_APPL_SHORT_NAME_RESP As Short = RESPONSE_EVENT + 54

    Public Const DISCONNECT_TRUNK_CALL_RESP As Short = RESPONSE_EVENT + 68

    Public Const CAMP_CALL_RESP As Short = RESPONSE_EVENT + 69
    Public Const PAGE_RESP As Short = RESPONSE_EVENT + 70
    Public Const PARK_CALL_RESP As Short = RESPONSE_EVENT + 71
    Public Const PICKUP_CALL_RESP As Short = RESPONSE_EVENT + 72
    Public Const RETRIEVE_PARKED_CALL_RESP As Short = RESPONSE_EVENT + 73
    Public Const TRANSFER_CALL_TO_VOICE_MAIL_RESP As Short = RESPONSE_EVENT + 74
    Public Const GET_DEVICE_LIST_RESP As Short = RESPONSE_EVENT + 75
    Public Const GET_HUNT_GROUP_LIST_RESP As Short = RESPONSE_EVENT + 76
    Public Const QUERY_DESTINATION_INFO_RESP As Short = RESPONSE_EVENT + 77

    Public Const GET_BUTTON_INFO_RESP As Short = RESPONSE_EVENT + 78
    Public Const SET_BUTTON_INFO_RESP As Short = RESPONSE_EVENT + 79
    Public Const GET_CLIENT_DEVICE_LIST_RESP As Short = RESPONSE_EVENT + 80
    Public Const GET_CONFIGURED_CLIENT_LIST_RESP As Short = RESPONSE_EVENT + 82
    Public Const QUERY_SERVER_PLATFORM_INFO_RESP As Short = RESPONSE_EVENT + 83
    Public Const GET_DEVICE_LIST_EX_RESP As Short = RESPONSE_EVENT + 84

    Public Const GET_CALL_DATA_RESP As Short = RESPONSE_EVENT + 96
    Public Const SET_CALL_DATA_RESP As Short = RESPONSE_EVENT + 97

    Public Const MUTE_VOICE_PATH_RESP As Short = RESPONSE_EVENT + 98
    Public Const UNMUTE_VOICE_PATH_RESP As Short = RESPONSE_EVENT + 99

    Public Const GET_HG_METRICS_RESP As Short = RESPONSE_EVENT + 100
    Public Const CLEAR_HG_METRICS_RESP As Short = RESPONSE_EVENT + 101
    Public Const QUERY_CONFERENCE_RESP As Short = RESPONSE_EVENT + 104
    Public Const QUERY_CONFERENCE_RESP_EXT As Short = RESPONSE_EVENT + 105

#Region "Session Event Definitions."
    ' Defines Computer Telephony session event constants.
    Public Const SESSION_STARTED As Short = SESSION_EVENT + 0
    ''' <summary>
    ''' SESSION_STARTED equals the session base &amp;H300 itself, so the group test and the
    ''' exact-value test both match it; SESSION_REJECTED is &amp;H305.
    ''' </summary>
    Public Const SESSION_STOPPED As Short = SESSION_EVENT + 1
    Public Const SESSION_RLS_KEY As Short = SESSION_EVENT + 2
    Public Const SESSION_SUSPENDED As Short = SESSION_EVENT + 3
    Public Const SESSION_CONTINUED As Short = SESSION_EVENT + 4
    Public Const SESSION_REJECTED As Short = SESSION_EVENT + 5
    Public Const SESSION_FEATURE_KEY As Short = SESSION_EVENT + 6

#End Region

#Region "System Event Type Definitions."
    ' Defines Computer Telephony System Event Constants.
    Public Const SYSTEM_CONNECTION As Short = SYSTEM_EVENT + 0
    ''' <summary>
    ''' System events add offsets 0 to 14 to &amp;H400. Offsets 11 and 12 have no constant here, and
    ''' tEventTypes uses offsets 32 to 34 of this group for names that have no constant of their
    ''' own.
    ''' </summary>
    Public Const ATTACHED_DEVICES As Short = SYSTEM_EVENT + 1
    Public Const SWITCH_MINUTE_UPDATE As Short = SYSTEM_EVENT + 2
    Public Const SWITCH_DN_LENGTH_CHANGE As Short = SYSTEM_EVENT + 3
    Public Const CTE_SHUTDOWN As Short = SYSTEM_EVENT + 4

    Public Const PING_RPC_CONNECTION As Short = SYSTEM_EVENT + 5
    Public Const CONFIGURED_CLIENT_INFO As Short = SYSTEM_EVENT + 6

    Public Const INFO_CALL_PARKED As Short = SYSTEM_EVENT + 7
    Public Const INFO_PARKED_CALL_RETRIEVED As Short = SYSTEM_EVENT + 8
    Public Const INFO_DEVICE_ACTIVE As Short = SYSTEM_EVENT + 9
    Public Const INFO_DEVICE_OUT_OF_SERVICE As Short = SYSTEM_EVENT + 10
    Public Const INFO_DEVICE_DN_CHANGE As Short = SYSTEM_EVENT + 13
    Public Const INFO_HUNT_GROUP_DN_CHANGE As Short = SYSTEM_EVENT + 14

#End Region

#Region "Device Event Type Definitions."

    ' Defines Computer Telephony Device Event Constants.
    Public Const DEVICE_ENABLE_CALL_FORWARD As Short = DEVICE_EVENT + 0
    ''' <summary>
    ''' Device events add offsets to &amp;H500; offset 5 has no constant.
    ''' </summary>
    Public Const DEVICE_DISABLE_CALL_FORWARD As Short = DEVICE_EVENT + 1
    Public Const DEVICE_MSG_WAITING As Short = DEVICE_EVENT + 2
    Public Const DEVICE_KEY As Short = DEVICE_EVENT + 3
    Public Const DEVICE_DN_CHANGE As Short = DEVICE_EVENT + 4
    Public Const DEVICE_DN_INFO As Short = DEVICE_EVENT + 6
    Public Const DEVICE_DO_NOT_DISTURB As Short = DEVICE_EVENT + 7
    Public Const DEVICE_DISABLED As Short = DEVICE_EVENT + 8
    Public Const DEVICE_ENABLED As Short = DEVICE_EVENT + 9
    Public Const DEVICE_CONFIGURATION_CHANGED As Short = DEVICE_EVENT + 10
    Public Const DEVICE_CONFIGURATION_UPDATED As Short = DEVICE_EVENT + 11
    Public Const DEVICE_DN_CALL_INFO As Short = DEVICE_EVENT + 12

#End Region

#Region "Application Event Type Definitions."

    ' Defines Computer Telephony Application Event Constants.
    Public Const CTE_INITIALIZING As Short = APPLICATION_EVENT + 0
    ''' <summary>
    ''' These all mask to &amp;H600, the value of tEventTypes.APPLICATIONEVENTS.
    ''' </summary>
    Public Const CTE_INITIALIZED As Short = APPLICATION_EVENT + 1
    Public Const CTE_INIT_FAILED As Short = APPLICATION_EVENT + 2
    Public Const CTE_TERMINATING As Short = APPLICATION_EVENT + 3
    Public Const CTE_TERMINATED As Short = APPLICATION_EVENT + 4
    Public Const CTE_REGISTER_REQUEST_HANDLER As Short = APPLICATION_EVENT + 5

#End Region

#Region "SPM Event Type Definitions."

    ' Defines Computer Telephony Response Constants.
    Public Const VM_CLEAR_MAILBOX_RESP As Short = &H1200

#End Region
#End Region

#Region "Event Type Groups and Names"
    ''' <summary>
    ''' The names EventMsgHandler dispatches on. A group is compared with eventType And
    ''' EVENT_TYPE_MASK, so each group is one of the class bases above; each name is the
    ''' constant of that event, or a free index in its group where no constant is defined.
    ''' </summary>
    Public Enum tEventTypes As Short
        ''' <summary>
        ''' Each group name equals one of the bases, so it is compared with the masked eventType,
        ''' while the event names are compared with the whole value. Several names share a value:
        ''' CPSPHEVENTS and CONSTCONFERENCEEVT are both 0, EVENTSESSIONSTARTED equals EVENTMGREVENTS
        ''' (&amp;H300), and CCAGENTLOGINRESP equals SUPERVPHEVENTS (&amp;H1000). An enum allows
        ''' this, but such a value does not by itself show which of its names is meant, and
        ''' converting it to text may give either name.
        ''' </summary>
        CPSPHEVENTS = CP_EVENT
        NETWORKEVENTS = RESPONSE_EVENT
        EVENTMGREVENTS = SESSION_EVENT
        SVCMGREVENTS = SYSTEM_EVENT
        SUPERVDEVICEEVENTS = DEVICE_EVENT
        APPLICATIONEVENTS = APPLICATION_EVENT
        VVEVENTS = VOICE_EVENT
        PBEVENTS = FAX_EVENT
        ACUEVENTS = SPM_EVENT
        SUPERVPHEVENTS = AGENT_EVENT
        ''' <summary>
        ''' CRMEVENTS (&amp;H1100) has no base constant above it; its low byte is zero, so it
        ''' matches the masked form of any eventType from &amp;H1100 to &amp;H11FF.
        ''' </summary>
        CRMEVENTS = &H1100S

        CONSTCONFERENCEEVT = CP_CONFERENCE
        CONSTSPLITCONFERENCECALLEVT = CP_SPLIT_CONFERENCE_CALL
        CONSTCONNECTEDEVT = CP_CONNECTED
        CONSTDIGITEVT = CP_DIGIT
        CONSTDISCONNECTEDEVT = CP_DISCONNECT
        CONSTHELDEVT = CP_HOLD
        CONSTNOTIFYEVT = CP_NOTIFY
        CONSTOFFEREDEVT = CP_OFFERED
        CONSTCALLINFOEVT = CP_CALL_INFO
        CONSTORIGINATEDEVT = CP_ORIGINATED
        CONSTTRANSFERREDEVT = CP_TRANSFER
        CONSTTRANSFERIMMEDEVT = CP_TRANSFER_IMMED
        CONSTUNHOLDEVT = CP_UNHOLD
        CONSTREJECTEVT = CP_REJECT
        CONSTINITIATEDEVT = CP_INITIATED
        ''' <summary>
        ''' Offsets 32 to 39 lie above CP_FAREND_STATUS (25), so none of these names shares a value
        ''' with a CP_ constant; CONSTDISPLAYEVT is 0 + 32 = 32.
        ''' </summary>
        CONSTDISPLAYEVT = CP_EVENT + 32
        CONSTDISTRIBUTEEVT = CP_EVENT + 33
        CONSTINTERCEPTEVT = CP_EVENT + 34
        CONSTMONITORSTARTEVT = CP_EVENT + 35
        CONSTMONITORSTOPEVT = CP_EVENT + 36
        CONSTNETWORKREACHEDEVT = CP_EVENT + 37
        CONSTQUEUEDEVT = CP_EVENT + 38
        CONSTUNCONFERENCEEVT = CP_EVENT + 39

        ACQUIRERESP = ACQUIRE_RESP
        RELEASEDEVICERESP = RELEASE_RESP
        SERVICEDEREGISTERED = DEREGISTER_SERVICE_RESP
        MONITORDEVICEBEGINRESP = MONITOR_DEVICE_BEGIN_RESP
        QUERYCALLRESP = QUERY_CALL_RESP
        QUERYDEVICERESP = QUERY_DEVICE_RESP
        ''' <summary>
        ''' Offsets 110 to 114 are above the highest response constant, QUERY_CONFERENCE_RESP_EXT
        ''' (105), so QUERYDEVICEEVT (&amp;H26E) through FAILURE (&amp;H272) match none of the
        ''' declared responses.
        ''' </summary>
        QUERYDEVICEEVT = RESPONSE_EVENT + 110
        CONSTPROTOCOLSTATE = RESPONSE_EVENT + 111
        CONSTNODE = RESPONSE_EVENT + 112
        CONSTDEVICE = RESPONSE_EVENT + 113
        FAILURE = RESPONSE_EVENT + 114

        EVENTSESSIONSTARTED = SESSION_STARTED
        EVENTSESSIONSTOPPED = SESSION_STOPPED
        EVENTSESSIONREFUSED = SESSION_REJECTED
        ''' <summary>
        ''' Offsets 16 to 20 are past SESSION_FEATURE_KEY (6), so these names cover session values
        ''' that have no constant of their own.
        ''' </summary>
        EVENTSESSIONREFRESHED = SESSION_EVENT + 16
        EVENTSESSIONBACKUP = SESSION_EVENT + 17
        EVENTSESSIONRECOVERED = SESSION_EVENT + 18
        EVENTSESSIONSUPERVISED = SESSION_EVENT + 19
        EVENTSESSIONNOTSUPERVISED = SESSION_EVENT + 20

        ''' <summary>
        ''' These names reuse system event values: SERVICERESET is ATTACHED_DEVICES (&amp;H401),
        ''' SERVICESTOP is CTE_SHUTDOWN (&amp;H404), and SERVICEONLINE and SERVICEOFFLINE are
        ''' INFO_DEVICE_ACTIVE and INFO_DEVICE_OUT_OF_SERVICE.
        ''' </summary>
        SERVICERESET = ATTACHED_DEVICES
        SERVICESTOP = CTE_SHUTDOWN
        SERVICEONLINE = INFO_DEVICE_ACTIVE
        SERVICEOFFLINE = INFO_DEVICE_OUT_OF_SERVICE
        MEDIARECEIVERPORTIDENT = SYSTEM_EVENT + 32
        MEDIARECEIVERPORTSTARTED = SYSTEM_EVENT + 33
        MEDIARECEIVERPORTSTOPPED = SYSTEM_EVENT + 34

        ''' <summary>
        ''' The agent names use AGENT_EVENT + 0 to 8, the same numbers as the CC_ event constants
        ''' further down. So CCAGENTLOGINRESP and CC_CONNECTION_STATUS are both &amp;H1000, and
        ''' CCAGENTLOGGEDOUTEVT (&amp;H1005) equals CC_ACTIVITY_CODE_PROMPT_BEGIN.
        ''' </summary>
        CCAGENTLOGINRESP = AGENT_EVENT + 0
        CCAGENTLOGOUTRESP = AGENT_EVENT + 1
        CCAGENTAVAILRESP = AGENT_EVENT + 2
        CCAGENTNOTREADYRESP = AGENT_EVENT + 3
        CCAGENTWORKNOTREADYRESP = AGENT_EVENT + 4
        CCAGENTLOGGEDOUTEVT = AGENT_EVENT + 5
        CCAGENTDEVICEINFOEVT = AGENT_EVENT + 6
        CCAGENTEVTSEQUENCEEVT = AGENT_EVENT + 7
        CCAGENTSTATEEVT = AGENT_EVENT + 8
    End Enum

    ''' <summary>
    ''' The eventClass byte that, within the call-processing group, marks an agent event.
    ''' </summary>
    Public Enum tEventClasses As Byte
        ''' <summary>
        ''' Declared As Byte so its values have the same type as tVbEventMessage.eventClass and the
        ''' msgClass parameter of mlOnEventMsg.
        ''' </summary>
        EVENTCLASSCP = 1
    End Enum
#End Region

#Region "Event Data Structures"

    ''' <summary>
    ''' MAX_CALLDATA_SIZE (42) plus one gives MAX_CALLDATA_SIZE_PLUS_ONE (43), the character length
    ''' of tCallData.callData. With the 2-byte label that makes tCallData_Size 45, and
    ''' MAX_LABELS_PER_CALL (5) such entries make the 225-character callData field of tQueryCall.
    ''' </summary>
    Public Const MAX_CALLDATA_SIZE As Short = 42
    Public Const MAX_LABELS_PER_CALL As Short = 5

    'Data Structure for sending data to DMS
    Public Const MIN_RESERVED_CALL_DATA_LABEL As Short = 1
    ''' <summary>
    ''' Labels are Short, and the hex literals with the S suffix are signed:
    ''' MIN_APPLICATION_CALL_DATA_LABEL (&amp;H8000S) is -32768 and MAX_APPLICATION_CALL_DATA_LABEL
    ''' (&amp;HFFFFS) is -1. Application labels are therefore the negative Shorts, reserved labels
    ''' run from 1 to 32767, and 0 is in neither range. A test such as label &gt;=
    ''' MIN_APPLICATION_CALL_DATA_LABEL And label &lt;= MAX_APPLICATION_CALL_DATA_LABEL works on the
    ''' signed values; the same bits read as unsigned give 32768 to 65535.
    ''' </summary>
    Public Const MAX_RESERVED_CALL_DATA_LABEL As Short = &H7FFF
    Public Const MIN_APPLICATION_CALL_DATA_LABEL As Short = &H8000S
    Public Const MAX_APPLICATION_CALL_DATA_LABEL As Short = &HFFFFS

#End Region

#Region "General Definitions"
#Region "Switch Type M-Constants"
    ''' <summary>
    ''' Switch types start at 1, so 0 matches none of them.
    ''' </summary>
    Public Const M_SWITCH_NORSTAR As Short = 1
    Public Const M_SWITCH_VOICE_MSC As Short = 2
    Public Const M_SWITCH_EDGE_MSC As Short = 3
#End Region

#Region "KSU Configuration M-Constants"
    ''' <summary>
    ''' Hardware codes start at 0, unlike the switch types, so 0 is a real value (M_KSU_HW_MODULAR)
    ''' and cannot stand for "not set".
    ''' </summary>
    Public Const M_KSU_HW_MODULAR As Short = 0
    Public Const M_KSU_HW_COMPACT As Short = 1
    Public Const M_KSU_HW_3X8 As Short = 2
    Public Const M_KSU_HW_DSCOMPACT As Short = 3
    Public Const M_KSU_HW_EXPCOMPACT As Short = 4
    Public Const M_KSU_HW_TURBO As Short = 5
    Public Const M_KSU_HW_MSC As Short = 6
    Public Const M_KSU_HW_CSC As Short = 7
#End Region

#Region "Switch Version M-Constants"
    ''' <summary>
    ''' Version codes are hex and not contiguous: &amp;H31 has no name, M_VER_DR2 is &amp;H32, and
    ''' &amp;H3F and &amp;H40 are skipped between M_VER_GPR07 and M_VER_GPR08.
    ''' </summary>
    Public Const M_VER_DR1 As Short = &H30
    Public Const M_VER_DR2 As Short = &H32
    Public Const M_VER_DR3 As Short = &H33
    Public Const M_VER_DR4 As Short = &H34
    Public Const M_VER_DR5 As Short = &H35
    Public Const M_VER_DR6 As Short = &H36
    Public Const M_VER_DR7 As Short = &H37

    Public Const M_VER_GPR01 As Short = &H38
    Public Const M_VER_GPR02 As Short = &H39
    Public Const M_VER_GPR03 As Short = &H3A
    Public Const M_VER_GPR04 As Short = &H3B
    Public Const M_VER_GPR05 As Short = &H3C
    Public Const M_VER_GPR06 As Short = &H3D
    Public Const M_VER_GPR07 As Short = &H3E

    Public Const M_VER_GPR08 As Short = &H41
    Public Const M_VER_GPR09 As Short = &H42
    Public Const M_VER_GPR10 As Short = &H43
    Public Const M_VER_GPR11 As Short = &H44
    Public Const M_VER_GPR12 As Short = &H45

    Public Const M_VER_BCM30 As Short = &H46
    Public Const M_VER_BCM35 As Short = &H47
    Public Const M_VER_BCM36 As Short = &H48
    Public Const M_VER_M50R1 As Short = &H49
    Public Const M_VER_BCM37 As Short = &H4A
    Public Const M_VER_BCM40 As Short = &H4B
    ''' <summary>
    ''' This constant and the one before it both hold &amp;H4B, so a Select Case over version codes
    ''' cannot tell them apart, and a second Case for the same value would never be reached.
    ''' </summary>
    Public Const M_VER_M50R2_BCM40 As Short = &H4B
    Public Const M_VER_M50R3 As Short = &H4C
#End Region

#Region "Switch Variant M-Constants"
    ''' <summary>
    ''' Variant codes run from 49 to 132 with gaps, among them 68, 74, 82 to 87, 100, 101 and 131.
    ''' </summary>
    Public Const M_VAR_DR3BASE As Short = 49
    Public Const M_VAR_CENTREX As Short = 50
    Public Const M_VAR_SWEDEN As Short = 51
    Public Const M_VAR_UK As Short = 52
    Public Const M_VAR_NORWEGIAN As Short = 53
    Public Const M_VAR_DUTCH As Short = 54
    Public Const M_VAR_DENMARK As Short = 55
    Public Const M_VAR_DR4BASE As Short = 56
    Public Const M_VAR_DR5BASE As Short = 57
    Public Const M_VAR_UK_WIRELESS As Short = 58
    Public Const M_VAR_MBRAZIL As Short = 59
    Public Const M_VAR_CENTREX_PLUS As Short = 60
    Public Const M_VAR_R100A_UK As Short = 61
    Public Const M_VAR_SWEDEN_P9 As Short = 62
    Public Const M_VAR_UK_DR2 As Short = 63
    Public Const M_VAR_R100A_NA As Short = 64
    Public Const M_VAR_DR6_NA As Short = 65
    Public Const M_VAR_MCMO_CT2_DR1 As Short = 66
    Public Const M_VAR_GERMANY As Short = 67
    Public Const M_VAR_BASIC_6X16 As Short = 69
    Public Const M_VAR_BASIC_4X8 As Short = 70
    Public Const M_VAR_DR7_NA As Short = 71
    Public Const M_VAR_DR7_US As Short = 72
    Public Const M_VAR_AUSTRALIAP1 As Short = 73
    Public Const M_VAR_UK_I420 As Short = 75
    Public Const M_VAR_SPECTRAP1 As Short = 76
    Public Const M_VAR_MICS_DR11 As Short = 77
    Public Const M_VAR_CT2P_DR11 As Short = 78
    Public Const M_VAR_ETIQ_DR11 As Short = 79
    Public Const M_VAR_GLOBALIZATION As Short = 80
    Public Const M_VAR_SPECTRA_ISDN As Short = 81
    Public Const M_VAR_MICS_20 As Short = 88
    Public Const M_VAR_ETIQ_MICS_20 As Short = 89
    Public Const M_VAR_NAT1_MICS_20 As Short = 90
    Public Const M_VAR_UK_SPECTRA_ISDN As Short = 91
    Public Const M_VAR_UK_TURBO_98 As Short = 92
    Public Const M_VAR_UK_SPECTRA_98 As Short = 93
    Public Const M_VAR_CICS_40 As Short = 94
    Public Const M_VAR_CT2P_MICS_40 As Short = 95
    Public Const M_VAR_ETIQ_MICS_40 As Short = 96
    Public Const M_VAR_NAT1_MICS_40 As Short = 97
    Public Const M_VAR_ETIQ_VOICE_MSC_10 As Short = 98
    Public Const M_VAR_CT2P_VOICE_MSC_10 As Short = 99
    Public Const M_VAR_CT2P_MICS_41 As Short = 102
    Public Const M_VAR_ETIQ_MICS_41 As Short = 103
    Public Const M_VAR_NAT1_MICS_41 As Short = 104
    Public Const M_VAR_CICS_41 As Short = 105
    Public Const M_VAR_MSP10_E As Short = 106
    Public Const M_VAR_MSP10_P As Short = 107
    Public Const M_VAR_MSP20_E As Short = 108
    Public Const M_VAR_MSP20_P As Short = 109
    Public Const M_VAR_SBCS11_E As Short = 110
    Public Const M_VAR_SBCS11_P As Short = 111
    Public Const M_VAR_SBCS2_E As Short = 112
    Public Const M_VAR_SBCS2_P As Short = 113
    Public Const M_VAR_CICS_50 As Short = 114
    Public Const M_VAR_MICS_P_50 As Short = 115
    Public Const M_VAR_MICS_E_50 As Short = 116
    Public Const M_VAR_MICS_6_50 As Short = 117
    Public Const M_VAR_EE25_E As Short = 118
    Public Const M_VAR_EE25_P As Short = 119
    Public Const M_VAR_EE30_E As Short = 120
    Public Const M_VAR_EE30_P As Short = 121
    Public Const M_VAR_EE35_E As Short = 122
    Public Const M_VAR_EE35_P As Short = 123
    Public Const M_VAR_EE36_E As Short = 124
    Public Const M_VAR_EE36_P As Short = 125
    Public Const M_VAR_M50R1 As Short = 126
    Public Const M_VAR_EE37_E As Short = 127
    Public Const M_VAR_EE37_P As Short = 128
    Public Const M_VAR_M50R2 As Short = 129
    Public Const M_VAR_BCM40 As Short = 130
    Public Const M_VAR_M50R3 As Short = 132
#End Region

#Region "Switch Market M-Constants"
    ''' <summary>
    ''' Market 0 is the default, not a country.
    ''' </summary>
    Public Const M_MARKET_DEFAULT As Short = 0
    Public Const M_MARKET_NORTH_AMERICA As Short = 1
    Public Const M_MARKET_UNITED_KINGDOM As Short = 2
    Public Const M_MARKET_FRANCE As Short = 3
    Public Const M_MARKET_GERMANY As Short = 4
    Public Const M_MARKET_SWEDEN As Short = 5
    Public Const M_MARKET_NORWAY As Short = 6
    Public Const M_MARKET_HOLLAND As Short = 7
    Public Const M_MARKET_PORTUGAL As Short = 8
    Public Const M_MARKET_AUSTRAILIA As Short = 9
    Public Const M_MARKET_HONG_KONG As Short = 10
    Public Const M_MARKET_TAIWAN As Short = 11
    Public Const M_MARKET_BRAZIL As Short = 12
    Public Const M_MARKET_CALA As Short = 13
    Public Const M_MARKET_TECH_TRIAL As Short = 14
    ''' <summary>
    ''' This constant and M_MARKET_TECH_TRIAL share the value 14, so the two names are the same
    ''' value wherever they are compared.
    ''' </summary>
    Public Const M_MARKET_GLOBAL As Short = 14
    Public Const M_MARKET_MEXICO As Short = 15
    Public Const M_MARKET_SOUTH_AFRICA As Short = 16
    Public Const M_MARKET_CARRIBEAN As Short = 17
    Public Const M_MARKET_VOICE_MSC As Short = 18
    Public Const M_MARKET_EDGE_MSC As Short = 19

    Public Const M_MARKET_DENMARK As Short = 20
    Public Const M_MARKET_EUROPE As Short = 21
    Public Const M_MARKET_ITALY As Short = 22
    Public Const M_MARKET_SPAIN As Short = 23
    Public Const M_MARKET_SWITZERLAND As Short = 24
    Public Const M_MARKET_CHINA As Short = 25
    Public Const M_MARKET_POLAND As Short = 26

    Public Const M_MARKET_NEWZEALAND As Short = 27
    Public Const M_MARKET_BAHRAIN As Short = 28
    Public Const M_MARKET_IRELAND As Short = 29
    Public Const M_MARKET_RUSSIA As Short = 30
    Public Const M_MARKET_QATAR As Short = 31
    Public Const M_MARKET_UAE As Short = 32
    Public Const M_MARKET_INDIA As Short = 33
    Public Const M_MARKET_SAUDIARABIA As Short = 34
    Public Const M_MARKET_MALAYSIA As Short = 35
    Public Const M_MARKET_AUSTRIA As Short = 36
    Public Const M_MARKET_ARGENTINA As Short = 37
    Public Const M_MARKET_VENEZUELA As Short = 38
    Public Const M_MARKET_COLOMBIA As Short = 39
    Public Const M_MARKET_CHILE As Short = 40
    Public Const M_MARKET_SINGAPORE As Short = 41
    Public Const M_MARKET_THAILAND As Short = 42
    Public Const M_MARKET_INDONESIA As Short = 43
    Public Const M_MARKET_PAKISTAN As Short = 44
    Public Const M_MARKET_PHILIPPINES As Short = 45
    Public Const M_MARKET_SOUTHKOREA As Short = 46

    Public Const M_MARKET_CZECH As Short = 47
    Public Const M_MARKET_FINLAND As Short = 48
    Public Const M_MARKET_ROMANIA As Short = 49
    Public Const M_MARKET_PERU As Short = 50
    Public Const M_MARKET_PANAMA As Short = 51
    Public Const M_MARKET_URUGUAY As Short = 52
#End Region

#Region "Device Type M-Constants"
    ''' <summary>
    ''' Device type names as text. tDeviceInfo.type is a 16-character array, longer than any of
    ''' these strings, so the text built from it has to be cut to its content before an equality
    ''' test. Under the default Option Compare Binary the test is case-sensitive, so
    ''' M_DEV_TYPE_IP20XX only matches the exact text "IP20xx".
    ''' </summary>
    Public Const M_DEV_TYPE_ATA As String = "ATA"
    Public Const M_DEV_TYPE_M7100 As String = "M7100"
    Public Const M_DEV_TYPE_M7208 As String = "M7208"
    Public Const M_DEV_TYPE_M7310 As String = "M7310"
    Public Const M_DEV_TYPE_M7324 As String = "M7324"
    Public Const M_DEV_TYPE_ISDN As String = "ISDN"
    Public Const M_DEV_TYPE_M7000 As String = "M7000"
    Public Const M_DEV_TYPE_J7316 As String = "J7316"
    Public Const M_DEV_TYPE_IP1230 As String = "IP1230"
    Public Const M_DEV_TYPE_IP1220 As String = "IP1220"
    Public Const M_DEV_TYPE_IP1210 As String = "IP1210"
    Public Const M_DEV_TYPE_IP20XX As String = "IP20xx"
    Public Const M_DEV_TYPE_IP2001 As String = "IP2001"
    Public Const M_DEV_TYPE_IP2002 As String = "IP2002"
    Public Const M_DEV_TYPE_IPWLESS As String = "IPWLS"
    ''' <summary>
    ''' This value contains a space and is 12 characters long, which still fits the 16-character
    ''' type field.
    ''' </summary>
    Public Const M_DEV_TYPE_DECT As String = "DMC Portable"
    Public Const M_DEV_TYPE_SIP As String = "SIP"
    Public Const M_DEV_TYPE_LINE As String = "LINE"
    Public Const M_DEV_TYPE_UNKNOWN As String = "UNKNOWN"
#End Region

#Region "Server Type M-Constants"
    ''' <summary>
    ''' M_SVR_TYPE_UNKNOWN holds the same text as M_DEV_TYPE_UNKNOWN, so a bare "UNKNOWN" does not
    ''' show which list it came from.
    ''' </summary>
    Public Const M_SVR_TYPE_PAGE As String = "PAGE"
    Public Const M_SVR_TYPE_CALLPARK As String = "CALLPARK"
    Public Const M_SVR_TYPE_ATTENDANT As String = "ATTENDANT"
    Public Const M_SVR_TYPE_CONFERENCE As String = "CONFERENCE"
    Public Const M_SVR_TYPE_UNKNOWN As String = "UNKNOWN"
#End Region

#Region "Priority M-Constants from 1 to 15"
    ''' <summary>
    ''' Priorities lie from 1 to 15. mtAcquire takes priority As Byte while these constants are
    ''' Short, so passing one needs a narrowing conversion such as CByte when Option Strict is on;
    ''' every value here fits.
    ''' </summary>
    Public Const M_LOW_PRIORITY As Short = 1
    Public Const M_MEDIUM_PRIORITY As Short = 8
    Public Const M_HIGH_PRIORITY As Short = 13
    Public Const M_MAX_PRIORITY As Short = 15
#End Region

#Region "Page Type M-Constants"
    ''' <summary>
    ''' Page types 0 to 2, with M_MIN_PAGE_TYPE and M_MAX_PAGE_TYPE as inclusive bounds; the Byte
    ''' field tCallState.pageType holds any of them.
    ''' </summary>
    Public Const M_PAGE_INTERNAL_ZONE As Short = 0
    Public Const M_PAGE_EXTERNAL_SPEAKER As Short = 1
    Public Const M_PAGE_COMBINED As Short = 2

    Public Const M_MIN_PAGE_TYPE As Short = M_PAGE_INTERNAL_ZONE
    Public Const M_MAX_PAGE_TYPE As Short = M_PAGE_COMBINED
#End Region

#Region "Page Zone M-Constants"
    ''' <summary>
    ''' Zone 0 means all zones and 1 to 6 name single zones, the same numbers as PAGE_ZONE_ALL,
    ''' FIRST_PAGE_ZONE and LAST_PAGE_ZONE further down.
    ''' </summary>
    Public Const M_PAGE_ALL As Short = 0

    Public Const M_PAGE_ZONE_1 As Short = 1
    Public Const M_PAGE_ZONE_2 As Short = 2
    Public Const M_PAGE_ZONE_3 As Short = 3
    Public Const M_PAGE_ZONE_4 As Short = 4
    Public Const M_PAGE_ZONE_5 As Short = 5
    Public Const M_PAGE_ZONE_6 As Short = 6

    Public Const M_MIN_PAGE_ZONE As Short = M_PAGE_ALL
    Public Const M_MAX_PAGE_ZONE As Short = M_PAGE_ZONE_6

    ''' <summary>
    ''' 255 lies outside the M_MIN_PAGE_ZONE to M_MAX_PAGE_ZONE range, so a range check rejects it;
    ''' it is also the largest value the Byte tCallState.pageZone can hold.
    ''' </summary>
    Public Const M_NIL_PAGE_ZONE As Short = 255
#End Region

#Region "Device Info M-Constants"
    'Used in querydevice bit mask buffer
    Public Const M_DEVICE_CAPABILITY As Short = 1
    ''' <summary>
    ''' Each info flag is a separate power of two, so flags combine with Or into one mask, such as
    ''' the wantedInfoMask of mtQueryDevice, and are tested with And; M_DN_STRING Or M_DEVICE_NAME
    ''' is 6.
    ''' </summary>
    Public Const M_DN_STRING As Short = 2
    Public Const M_DEVICE_NAME As Short = 4
    Public Const M_DEVICE_STATUS As Short = 8
    Public Const M_DEVICE_CALL_STATUS As Short = 16
#End Region

#Region "Call Distance M-Constants"
    Public Const M_UNKNOWN_DISTANCE As Short = 0
    Public Const M_LOCAL_DISTANCE As Short = 1
    Public Const M_LONG_DISTANCE As Short = 2
#End Region

#Region "Used in querydn() call"
    ''' <summary>
    ''' These are bit flags (1, 2, 4, 8, &amp;H20, &amp;H40 and &amp;H100) and combine with Or; bits
    ''' &amp;H10 and &amp;H80 have no name here.
    ''' </summary>
    Public Const M_SET_DNS As Short = 1
    Public Const M_APP_DNS As Short = 2
    Public Const M_COMPANION_DNS As Short = 4
    Public Const M_ISDN_DECT_DNS As Short = 8

    Public Const M_USED_DNS As Short = &H20
    Public Const M_UNUSED_DNS As Short = &H40

    Public Const M_CO_LINES As Short = &H100
#End Region

#Region "Used in the Querydevice call"
    ''' <summary>
    ''' M_DISPLAY_BUTTONS and M_ENABLE_SOFTKEYS are both 1, and M_DIALPAD and M_ENABLE_DIALPAD_KEYS
    ''' are both 2, so what a bit means depends on which mask it is read from.
    ''' </summary>
    Public Const M_DISPLAY_BUTTONS As Short = 1
    Public Const M_DIALPAD As Short = 2
    Public Const M_NAV_BUTTONS As Short = 4
    Public Const M_ENABLE_SOFTKEYS As Short = 1
    Public Const M_ENABLE_DIALPAD_KEYS As Short = 2

    ''' <summary>
    ''' The softkey enable bits are 256, 512 and 1024 and the navigation bits run from 4096 to
    ''' &amp;H8000S, so none of them overlaps the low flags 1 and 2.
    ''' </summary>
    Public Const M_ENABLE_SOFTKEY_LEFT As Short = 256
    Public Const M_ENABLE_SOFTKEY_MIDDLE As Short = 512
    Public Const M_ENABLE_SOFTKEY_RIGHT As Short = 1024

    Public Const M_ENABLE_NAVKEY_LEFT As Short = 4096
    Public Const M_ENABLE_NAVKEY_RIGHT As Short = 8192
    Public Const M_ENABLE_NAVKEY_UP As Short = 16384
    ''' <summary>
    ''' &amp;H8000S is the sign bit of a Short, -32768, so any mask that includes
    ''' M_ENABLE_NAVKEY_DOWN is negative. Test bits with (mask And flag) &lt;&gt; 0, not with a
    ''' greater-than-zero check.
    ''' </summary>
    Public Const M_ENABLE_NAVKEY_DOWN As Short = &H8000S

    Public Const M_DB1 As Short = 1
    Public Const M_DB2 As Short = 2
    Public Const M_DB3 As Short = 3

    ''' <summary>
    ''' Softkeys are numbered 1 to 3 and navigation keys continue from 4 to 7, so the seven keys
    ''' form one sequence; these are key positions, not the bit values above.
    ''' </summary>
    Public Const M_SOFTKEY_LEFT As Short = 1
    Public Const M_SOFTKEY_MIDDLE As Short = 2
    Public Const M_SOFTKEY_RIGHT As Short = 3

    Public Const M_NAVKEY_LEFT As Short = 4
    Public Const M_NAVKEY_RIGHT As Short = 5
    Public Const M_NAVKEY_UP As Short = 6
    Public Const M_NAVKEY_DOWN As Short = 7
#End Region

#Region "Used in the MtHoldCall _IN function"
    ''' <summary>
    ''' Hold types 19 and 20 equal CP_HOLD_OPEN and CP_HOLD_EXCLUSIVE. mtHoldCall takes holdType As
    ''' Byte, so these Short values have to be narrowed before the call when Option Strict is on.
    ''' </summary>
    Public Const M_HOLD_NORMAL As Short = 19
    Public Const M_HOLD_EXCLUSIVE As Short = 20
#End Region

#Region "Infa Alerts In the play tone call"
    ''' <summary>
    ''' Alert codes 0 to 7, with 0 for silence.
    ''' </summary>
    Public Const M_SILENCE As Short = 0
    Public Const M_ATTENTION_ALERT As Short = 1
    Public Const M_ERROR_ALERT As Short = 2
    Public Const M_HELD_LINE_REM_ALERT As Short = 3
    Public Const M_MIC_ON_ALERT As Short = 4
    Public Const M_PAGE_ALERT As Short = 5
    Public Const M_CONFIRMATION_ALERT As Short = 6
    Public Const M_PRIORITY_ALERT As Short = 7
#End Region

#Region "Tone Definitios for MUs set tones command"
    ''' <summary>
    ''' Tones 0 to 18, with M_TONE_RANGE_LOW and M_TONE_RANGE_HIGH as inclusive bounds. The DTMF
    ''' digits are consecutive from M_TONE_DTMF_0 (6), so digit d is M_TONE_DTMF_0 + d; digit 7
    ''' gives 13, which is M_TONE_DTMF_7.
    ''' </summary>
    Public Const M_TONE_CP_DIAL As Short = 0
    Public Const M_TONE_CP_BUSY As Short = 1
    Public Const M_TONE_CP_REORDER As Short = 2
    Public Const M_TONE_CP_HOLD As Short = 3
    Public Const M_TONE_CP_MUSIC As Short = 4
    Public Const M_TONE_CP_RINGBACK As Short = 5

    Public Const M_TONE_DTMF_0 As Short = 6
    Public Const M_TONE_DTMF_1 As Short = 7
    Public Const M_TONE_DTMF_2 As Short = 8
    Public Const M_TONE_DTMF_3 As Short = 9
    Public Const M_TONE_DTMF_4 As Short = 10
    Public Const M_TONE_DTMF_5 As Short = 11
    Public Const M_TONE_DTMF_6 As Short = 12
    Public Const M_TONE_DTMF_7 As Short = 13
    Public Const M_TONE_DTMF_8 As Short = 14
    Public Const M_TONE_DTMF_9 As Short = 15
    Public Const M_TONE_DTMF_STAR As Short = 16
    Public Const M_TONE_DTMF_OCTO As Short = 17

    ''' <summary>
    ''' Silence is 18, placed after the DTMF block, and it is also the upper bound of the tone
    ''' range.
    ''' </summary>
    Public Const M_TONE_CP_SILENCE As Short = 18

    Public Const M_TONE_RANGE_LOW As Short = M_TONE_CP_DIAL
    Public Const M_TONE_RANGE_HIGH As Short = M_TONE_CP_SILENCE
#End Region

#Region "Voice Path Definations Tones Playing"
    ''' <summary>
    ''' Tone paths use 0 for headset and 1 for handset, while the M_VOICE_PATH_ constants further
    ''' down use 3 for headset and 2 for handset, so the two sets cannot be exchanged.
    ''' </summary>
    Public Const M_TONE_PATH_HEADSET As Short = 0
    Public Const M_TONE_PATH_HANDSET As Short = 1
    Public Const M_TONE_PATH_SPEAKER As Short = 2
#End Region

    'Used by the SetButtonInfo
#Region "used in the enable disable calls"
    ''' <summary>
    ''' 1 disables and 2 enables; 0 names neither.
    ''' </summary>
    Public Const M_DISABLE_DEVICE As Short = 1
    Public Const M_ENABLE_DEVICE As Short = 2
#End Region

#Region "Used in set do not disturn call "
    ''' <summary>
    ''' M_DND_RELEASE and M_DND_ALERT_OFF use 0 and 1, the same numbers as M_DND_OFF and M_DND_ON
    ''' further down, so a value alone does not show which set it belongs to.
    ''' </summary>
    Public Const M_DND_RELEASE As Short = 0
    Public Const M_DND_ALERT_OFF As Short = 1
#End Region

#Region "Used in Device Message Waiting call"
    ''' <summary>
    ''' Here 0 is on and 1 is off, the reverse of M_DND_OFF (0) and M_DND_ON (1); M_MWI_ON and
    ''' M_MWI_OFF follow the same 0-is-on order.
    ''' </summary>
    Public Const DEVICE_MSG_WAITING_ON As Short = 0
    Public Const DEVICE_MSG_WAITING_OFF As Short = 1
    ''' <summary>
    ''' CP_MUTED (1) has the same value as DEVICE_MSG_WAITING_OFF, so each must be read in the
    ''' context of its own event.
    ''' </summary>
    Public Const CP_MUTED As Short = 1
    Public Const CP_UNMUTED As Short = 2
#End Region

#Region "Used in the Message Waiting call"
    Public Const M_MWI_ON As Short = 0
    Public Const M_MWI_OFF As Short = 1
#End Region


#Region "Used in the Set Do Not Disturn call"
    Public Const M_DND_OFF As Short = 0
    Public Const M_DND_ON As Short = 1
#End Region

    ' Language definitions
#Region "Used in the Querydn call"
    ''' <summary>
    ''' Language codes 0 to 18, plus 255 for unknown; the Short tDeviceInfo.language field holds any
    ''' of them.
    ''' </summary>
    Public Const M_ENGLISH_NA As Short = 0
    Public Const M_FRENCH_CDN As Short = 1
    Public Const M_SPANISH As Short = 2
    Public Const M_NORWEGIAN As Short = 3
    Public Const M_SWEDISH As Short = 4
    Public Const M_PORTUGUESE As Short = 5
    Public Const M_DUTCH As Short = 6
    Public Const M_ENGLISH_UK As Short = 7
    Public Const M_DANISH As Short = 8
    Public Const M_VICAP_OPERATING As Short = 9
    Public Const M_BRAZIL_PORTUGUESE As Short = 10
    Public Const M_ENGLISH_AUSTR As Short = 11
    Public Const M_TURKISH As Short = 12
    Public Const M_ITALIAN As Short = 13
    Public Const M_GERMAN As Short = 14
    Public Const M_FRENCH_EURO As Short = 15
    Public Const M_SPANISH_EURO As Short = 16
    Public Const M_POLISH As Short = 17
    Public Const M_CZECH As Short = 18
    Public Const M_UNKNOWN As Short = 255
#End Region

#Region "Event Type Definition."
    ''' <summary>
    ''' Digit directions, compared with the Byte digitDirection field of tCpDigitEvt.
    ''' </summary>
    Public Const M_OUTBOUND_DIGITS As Short = 0
    Public Const M_INBOUND_DIGITS As Short = 1
#End Region

#Region "Service Type Definitions"
    ''' <summary>
    ''' Service types 1 to 9, with M_SERVICE_MIN and M_SERVICE_MAX as inclusive bounds;
    ''' mbRegisterService takes the value as a Short.
    ''' </summary>
    Public Const M_SERVICE_CLID_ACTIVE As Short = 1
    Public Const M_SERVICE_CLID_PASSIVE As Short = 2
    Public Const M_SERVICE_DEVICE_STATUS As Short = 3
    Public Const M_SERVICE_AUTO_CALL_QUERY As Short = 4
    Public Const M_SERVICE_TIME As Short = 5
    Public Const M_SERVICE_RSRC_EVENTS As Short = 6
    Public Const M_SERVICE_CALL_PARKED As Short = 7
    Public Const M_SERVICE_DEVICE_CHANGE As Short = 8
    Public Const M_SERVICE_HUNT_GROUP_CHANGE As Short = 9
    Public Const M_SERVICE_MIN As Short = M_SERVICE_CLID_ACTIVE
    Public Const M_SERVICE_MAX As Short = M_SERVICE_HUNT_GROUP_CHANGE
#End Region

#Region "Indicator Type Definitions"
    ''' <summary>
    ''' Indicator states 0 to 4.
    ''' </summary>
    Public Const M_IDLE_INDICATOR As Short = 0
    Public Const M_ACTIVE_INDICATOR As Short = 1
    Public Const M_ALERT_INDICATOR As Short = 2
    Public Const M_IHOLD_INDICATOR As Short = 3
    Public Const M_UHOLD_INDICATOR As Short = 4
#End Region

#Region "MADN Status Definitions"
    ''' <summary>
    ''' MADN statuses 0 to 4 fit the Byte madnStatus field of tDnCallInfoItem; 0 means no
    ''' information, not idle.
    ''' </summary>
    Public Const M_MADN_NO_INFO As Short = 0
    Public Const M_MADN_IDLE As Short = 1
    Public Const M_MADN_ACTIVE As Short = 2
    Public Const M_MADN_HELD As Short = 3
    Public Const M_MADN_HELD_EXCLUSIVE As Short = 4
#End Region

#Region "Call Location Definitions"
    ''' <summary>
    ''' Location codes for the Byte callLocation field of tDnCallInfoItem; 0 means no call.
    ''' </summary>
    Public Const M_NO_CALL As Short = 0
    Public Const M_CALL_HERE As Short = 1
    Public Const M_CALL_THERE As Short = 2
#End Region


#End Region

#Region "Session State M-Constants"
    Public Const MAX_B_CHANNELS_ON_DEVICE As Short = 32
#End Region

#Region "CTE Connection/Disconnection Constants"
#Region "Device Connection Enumerators"
    ''' <summary>
    ''' Connection kinds 0 to 3, with 0 for unknown.
    ''' </summary>
    Public Const DEVICE_CONNECTION_UNKNOWN As Short = 0
    Public Const DEVICE_CONNECTION_RS232 As Short = 1
    Public Const DEVICE_CONNECTION_USB As Short = 2
    Public Const DEVICE_CONNECTION_BUS As Short = 3
#End Region

#Region "Device Connection State Constants"
    ''' <summary>
    ''' The ON_ names take 0 to 4 and the OFF_ names 5 to 9, with 10 for a channel status change. A
    ''' test such as state &gt;= CONNECTION_OFF_DEVICE_CABLES And state &lt;=
    ''' CONNECTION_OFF_FW_UPDATE therefore picks out all the OFF_ cases.
    ''' </summary>
    Public Const CONNECTION_ON_INITIALIZATION As Short = 0
    Public Const CONNECTION_ON_DEVICE_RECONNECTED As Short = 1
    Public Const CONNECTION_ON_DEVICE_RESET As Short = 2
    Public Const CONNECTION_ON_FW_UPDATE_FINISHED As Short = 3
    Public Const CONNECTION_ON_KSU_RESTARTED As Short = 4
    Public Const CONNECTION_OFF_DEVICE_CABLES As Short = 5
    Public Const CONNECTION_OFF_DEVICE_NOT_RESPONDING As Short = 6
    Public Const CONNECTION_OFF_TCM_LOST As Short = 7
    Public Const CONNECTION_OFF_KSU_RESET As Short = 8
    Public Const CONNECTION_OFF_FW_UPDATE As Short = 9
    Public Const CONNECTION_CHANNEL_STATUS_CHANGE As Short = 10
#End Region

#Region "CTE Shutdown States"
    ''' <summary>
    ''' Shutdown reasons 0 to 8, one contiguous run.
    ''' </summary>
    Public Const CTE_SHUTDOWN_TERMINATED_BY_USER As Short = 0
    Public Const CTE_SHUTDOWN_KSU_CONNECTION_LOST As Short = 1
    Public Const CTE_SHUTDOWN_DEVICE_CONNECTION_LOST As Short = 2
    Public Const CTE_SHUTDOWN_DEVICE_RESET As Short = 3
    Public Const CTE_SHUTDOWN_DEVICE_FIRMWARE_UPDATE As Short = 4
    Public Const CTE_SHUTDOWN_NO_MORE_CLIENTS As Short = 5
    Public Const CTE_SHUTDOWN_INITIALIZATION_FAILED As Short = 6
    Public Const CTE_SHUTDOWN_UNKNOWN_REASON As Short = 7
    Public Const CTE_SHUTDOWN_RPC_CONNECTION_FAILED As Short = 8

    ''' <summary>
    ''' Connected reasons. cteGetText("REASON", ...) has text for 0, 1, 34, 48 and 53 to 57. The
    ''' values 47 and 49 to 52 fall through to the fallback, so CP_CONN_CALL_FWD (50) comes back as
    ''' the caller's typ followed by "-50".
    ''' </summary>
    Public Const CP_CONN_NORMAL As Short = 0
    Public Const CP_CONN_OFF_NET As Short = 1
    Public Const CP_CONN_CALL_PICKUP As Short = 34
    Public Const CP_CONN_TRANSFER As Short = 47
    Public Const CP_CONN_PARK_CALLBACK As Short = 48
    Public Const CP_CONN_CALL_BACK As Short = 49
    Public Const CP_CONN_CALL_FWD As Short = 50
    Public Const CP_CONN_FWD_BUSY As Short = 51
    Public Const CP_CONN_FWD_NO_ANSWER As Short = 52
    Public Const CP_CONN_ANSWERED As Short = 53
    Public Const CP_CONN_PARK_RETRIEVED As Short = 54
    Public Const CP_CONN_CAMP_CALLBACK As Short = 55
    Public Const CP_CONN_PAGE As Short = 56
    Public Const CP_CONN_CONF_SVR As Short = 57
#End Region

#End Region
#Region "CP Disconnect Reason Types."

    ' Constant definitions for use with CP_Discont.Reason.
    Public Const CP_DISC_NORMAL As Short = 2
    ''' <summary>
    ''' Disconnect reasons 2 to 10, 16 to 18, 29 and 30, not in ascending order in this list;
    ''' cteGetText has text for each of them.
    ''' </summary>
    Public Const CP_DISC_TRANSFER As Short = 3
    Public Const CP_DISC_TRANSFER_IMMED As Short = 4
    Public Const CP_DISC_AUDIT As Short = 5
    Public Const CP_DISC_ANSWERED As Short = 6
    Public Const CP_DISC_HUNT_GROUP As Short = 7
    Public Const CP_DISC_HUNT_GROUP_OVERFLOW As Short = 8
    Public Const CP_DISC_PAGE As Short = 9
    Public Const CP_DISC_PAGE_TIMEOUT As Short = 10
    Public Const CP_DISC_CALL_CAMPED As Short = 29
    Public Const CP_DISC_CALL_PARKED As Short = 30
    Public Const CP_DISC_CO_CONF As Short = 16
    Public Const CP_DISC_XFER_TO_CONF_SVR As Short = 17
    Public Const CP_DISC_CONF_END As Short = 18
#End Region
#Region "CP Notify Reason Types."

    ' Constant definitions for the CP_Notify.Reason field.
    Public Const CP_NOTIFY_DEVICE_ACTIVE As Short = 32
    ''' <summary>
    ''' Notify reasons 32, 33 and 38 to 44; cteGetText has text for each of them.
    ''' </summary>
    Public Const CP_NOTIFY_PAGE As Short = 33
    Public Const CP_NOTIFY_MADN_IDLE As Short = 38
    Public Const CP_NOTIFY_MADN_HELD As Short = 39
    Public Const CP_NOTIFY_MADN_ACTIVE As Short = 40
    Public Const CP_NOTIFY_POOL_BUSY As Short = 41
    Public Const CP_NOTIFY_POOL_AVAILABLE As Short = 42
    Public Const CP_NOTIFY_LINE_IDLE As Short = 43
    Public Const CP_NOTIFY_LINE_ACTIVE As Short = 44
#End Region

#Region "CP Offered Reason Types."

    ' Constant definitions for the CP_Offered.Reason field.
    Public Const CP_OFFER_NORMAL As Short = 7
    ''' <summary>
    ''' Offered reasons share numbers with the other reason sets, and cteGetText looks only at the
    ''' number. CP_OFFER_TRANSFER (8) therefore comes back as "Hunt group overflow", the disconnect
    ''' text for 8. A value with no Case, such as CP_OFFER_CALL_FWD (26), comes back as typ &amp;
    ''' "-26".
    ''' </summary>
    Public Const CP_OFFER_TRANSFER As Short = 8
    Public Const CP_OFFER_CALLBACK As Short = 9
    Public Const CP_OFFER_CALLBACK_NO_PLACE As Short = 10
    Public Const CP_OFFER_CALLBACK_BUSY As Short = 11
    Public Const CP_OFFER_CALLBACK_DND As Short = 12
    Public Const CP_OFFER_CALLBACK_NO_ANS As Short = 13
    Public Const CP_OFFER_CALLBACK_NO_RESP As Short = 14
    Public Const CP_OFFER_CALL_CAMPED As Short = 15
    Public Const CP_OFFER_CAMP_CALLBACK As Short = 16
    Public Const CP_OFFER_CALL_PICKUP As Short = 17
    Public Const CP_OFFER_PARK_RETRIEVED As Short = 18
    Public Const CP_OFFER_CALL_FWD As Short = 26
    Public Const CP_OFFER_FWD_NO_ANSWER As Short = 27
    Public Const CP_OFFER_FWD_BUSY As Short = 28
    Public Const CP_OFFER_PARK_CALLBACK As Short = 29
    Public Const CP_OFFER_ILG As Short = 54
    Public Const CP_OFFER_PRIORITY As Short = 64
    Public Const CP_OFFER_PRIVACY As Short = 65
    Public Const CP_OFFER_ANSWER_KEY As Short = 66
    Public Const CP_OFFER_HUNT_GROUP As Short = 67
    Public Const CP_OFFER_HUNT_GROUP_OVERFLOW As Short = 68

#End Region


#Region "CP Extend Reason Types."
    ''' <summary>
    ''' Extend reasons 32 to 35 and 42 to 48; CP_OFFER_EXTEND (32) has the same number as
    ''' CP_NOTIFY_DEVICE_ACTIVE.
    ''' </summary>
    Public Const CP_OFFER_EXTEND As Short = 32
    Public Const CP_EXTEND_NO_RING As Short = 33
    Public Const CP_EXTEND_CALLBACK As Short = 34
    Public Const CP_EXTEND_FWD_NO_ANS As Short = 35
    Public Const CP_EXTEND_DRT As Short = 42
    Public Const CP_EXTEND_DND As Short = 43
    Public Const CP_EXTEND_REQ_DND As Short = 44
    Public Const CP_EXTEND_FWD_DRT As Short = 45
    Public Const CP_EXTEND_FWD_REROUTE As Short = 46
    Public Const CP_EXTEND_SERVICE_MODE As Short = 47
    Public Const CP_EXTEND_FWD_BUSY As Short = 48
#End Region

#Region "CP Originated Reason Types."

    ' Constant definitions for the CP_Originated.Reason field.
    Public Const CP_ORIG_NORMAL As Short = 11
    ''' <summary>
    ''' Originated reasons 11 to 17. cteGetText has text for 11 to 14, 15 falls through to typ &amp;
    ''' "-15", and 16 and 17 hit the disconnect Cases for those numbers.
    ''' </summary>
    Public Const CP_ORIG_OFF_NET As Short = 12
    Public Const CP_ORIG_TRUNK_OFF_NET As Short = 13
    Public Const CP_ORIG_PAGE As Short = 14
    Public Const CP_ORIG_TARGET_BUSY As Short = 15
    Public Const CP_ORIG_INVALID_DEST As Short = 16
    Public Const CP_ORIG_PRIVACY As Short = 17

#End Region
#Region "CP Password Types."

    ' Constant definitions for the disa password result.
    Public Const CP_PASSWORD_VALID As Short = 0
    Public Const CP_PASSWORD_INVALID As Short = 1

#End Region
#Region "CP Restricted Line Reason Type"

    ' Constant definitions for the CP_Restricted_Line.Reason field.
    Public Const CP_TRUNK_LINE As Short = 3
    ''' <summary>
    ''' Restricted line reasons 3 to 7.
    ''' </summary>
    Public Const CP_TARGET_LINE As Short = 4
    Public Const CP_SLR_LINE As Short = 5
    Public Const CP_TANDEM_LINE As Short = 6
    Public Const CP_AC15_LINE As Short = 7

#End Region
#Region "CP Hold Reason Types."

    ' Constant definitions for the CP_Hold.Reason field.
    Public Const CP_HOLD_OPEN As Short = 19
    ''' <summary>
    ''' These two equal M_HOLD_NORMAL (19) and M_HOLD_EXCLUSIVE (20), so the hold type sent to
    ''' mtHoldCall and these reason values use the same numbers.
    ''' </summary>
    Public Const CP_HOLD_EXCLUSIVE As Short = 20

#End Region

    ' Constant definitions for the CP_RingAgainChange.Reason field.

#Region "CP Redirected Reason Types"
    ''' <summary>
    ''' Ring-again reasons 21 to 25, one contiguous run.
    ''' </summary>
    Public Const CP_RING_AGAIN_OFFER As Short = 21
    Public Const CP_RING_AGAIN_EXPIRED As Short = 22
    Public Const CP_RING_AGAIN_SET As Short = 23
    Public Const CP_RING_AGAIN_CANCEL As Short = 24
    Public Const CP_RING_AGAIN_CALL As Short = 25
#End Region

#Region "CP Forwarding Status Reason Types."

    ' Constant definitions for the CP_Forwarding_Status.Reason field.
    Public Const CP_FWD_NORMAL As Short = 34
    ''' <summary>
    ''' Forwarding reasons 34 to 37 and 41. 34 is also CP_CONN_CALL_PICKUP, which cteGetText renders
    ''' as "Call pickup".
    ''' </summary>
    Public Const CP_FWD_ALL_CALLS As Short = 35
    Public Const CP_FWD_NO_ANSWER As Short = 36
    Public Const CP_FWD_BUSY As Short = 37
    Public Const CP_REDIR_FWD_NO_ANSWER As Short = 41

#End Region

#Region "Reroute Reason Types."


    ' CP_OFFERED Call - Reason code in offer indicating the call was retrieved
    '					from the Park Queue
    ' Offered and Originated Confirmation Calls(DMS specialized calls)
    Public Const REROUTE_CALL_FWD As Short = 0
    ''' <summary>
    ''' Reroute reasons 0 to 14 and callback reasons 16 to 23; 15 has no name.
    ''' </summary>
    Public Const REROUTE_CALL_FWD_BUSY As Short = 1
    Public Const REROUTE_TO_PRIME_DRT As Short = 2
    Public Const REROUTE_TO_PRIME_DND As Short = 3
    Public Const REROUTE_TO_PRIME_NO_RING As Short = 4
    Public Const REROUTE_TO_PRIME_CALLBACK As Short = 5
    Public Const REROUTE_TO_PRIME_FWD_NO_ANS As Short = 6
    Public Const REROUTE_TO_PRIME_REQ_DND As Short = 7
    Public Const REROUTE_TO_PRIME_FWD_DRT As Short = 8
    Public Const REROUTE_SERVICE_MODE As Short = 9
    Public Const REROUTE_TO_PRIME_TARGET_BUSY As Short = 10
    Public Const REROUTE_TO_PRIME_INVALID_DEST As Short = 11
    Public Const REROUTE_HUNT_GROUP As Short = 12

    ' Additional Call Forward Reroute Reasons for Classic Systems (Compact,MSC,CSC)
    Public Const REROUTE_CALL_FWD_ALL_CALLS As Short = 13
    Public Const REROUTE_CALL_FWD_NO_ANSWER As Short = 14

    Public Const CALLBACK_NO_PLACE As Short = 16
    Public Const CALLBACK_BUSY As Short = 17
    Public Const CALLBACK_DND As Short = 18
    Public Const CALLBACK_NO_ANS As Short = 19
    Public Const CALLBACK_NO_RESP As Short = 20
    Public Const CALLBACK_PARK_NOT_RETRIEVED As Short = 21
    Public Const CALLBACK_CAMP_NO_ANS As Short = 22
    Public Const CALLBACK_CAMP_MAX_CALL_CAMP As Short = 23

    ' Additional Dms Specialized Call Reroute Reasons
    Public Const REROUTE_UNKNOWN As Short = &HDFFFS
    ''' <summary>
    ''' With the S suffix, REROUTE_UNKNOWN (&amp;HDFFFS) is -8193 and NOT_REROUTED (&amp;HEFFFS) is
    ''' -4097, so a Short reason can be negative. Compare it with these constants directly rather
    ''' than testing whether it is zero or more.
    ''' </summary>
    Public Const NOT_REROUTED As Short = &HEFFFS

#End Region

#Region "CP Reject Reason Types."

    ' Constant definitions for the CP_Reject.Reason field.
    Public Const CP_REJECT_BUSY As Short = 0
    ''' <summary>
    ''' Reject reasons 0 to 7 and 16, compared with the Short reason of tCpRejectEvt.
    ''' </summary>
    Public Const CP_REJECT_PRIORITY_ATTEMPT As Short = 1
    Public Const CP_REJECT_INCOMING_ONLY As Short = 2
    Public Const CP_REJECT_FORWARDED As Short = 3
    Public Const CP_REJECT_ALREADY_CONNECTED As Short = 4
    Public Const CP_REJECT_ASLEEP As Short = 5
    Public Const CP_REJECT_BLOCKED As Short = 6
    Public Const CP_REJECT_UNKNOWN As Short = 7
    Public Const CP_REJECT_DEST_OUT_OF_SERVICE As Short = 16

#End Region

#Region "CP Disconnect Reason Types."

    ' Constant definitions for the CP_Disconnected.Reason field.
    Public Const DISC_NORMAL As Short = 1
    Public Const DISC_USERBUSY As Short = 2
    Public Const DISC_TIMEREXP As Short = 3
    Public Const DISC_OUTOFSERVICE As Short = 4
    Public Const DISC_NOROUTE As Short = 5
    Public Const DISC_REJECTED As Short = 6
    Public Const DISC_NOANSWER As Short = 7
    Public Const DISC_PROTERROR As Short = 8
    Public Const DISC_QOSUNAVAIL As Short = 9
    Public Const DISC_UNKNOWN As Short = 10
    Public Const DISC_RESOURCEERROR As Short = 11
    Public Const DISC_NETCONGESTION As Short = 12
    Public Const DISC_INCOMPATIBLE As Short = 13
    Public Const DISC_NUMCHANGED As Short = 14

#End Region

#Region "Voice Path Query Return Types"
    ''' <summary>
    ''' Voice path 0 is idle, handset is 2 and headset is 3, unlike the tone-path constants above.
    ''' </summary>
    Public Const M_VOICE_PATH_IDLE As Short = 0
    Public Const M_VOICE_PATH_HANDSFREE As Short = 1
    Public Const M_VOICE_PATH_HANDSET As Short = 2
    Public Const M_VOICE_PATH_HEADSET As Short = 3
#End Region

#Region "handsfree query return values"
    ''' <summary>
    ''' Handsfree values 0, 1 and 3; 2 has no name.
    ''' </summary>
    Public Const M_HANDSFREE_OFF As Short = 0
    Public Const M_HANDSFREE_ON_MUTED As Short = 1
    Public Const M_HANDSFREE_ON As Short = 3
#End Region

#Region "hook switch query return values"
    Public Const M_HOOK_SWITCH_ON As Short = 0
    Public Const M_HOOK_SWITCH_OFF As Short = 1
#End Region


    ''' <summary>
    ''' 0 for external, 1 for internal.
    ''' </summary>
    Public Const DESTINATION_EXTERNAL As Short = 0
    Public Const DESTINATION_INTERNAL As Short = 1

    ''' <summary>
    ''' With B1 at index 0 and B2 at index 1, the two channels of a loop take indexes 0 and 1, one
    ''' below B_CHANNELS_PER_TCM_LOOP.
    ''' </summary>
    Public Const B_CHANNELS_PER_TCM_LOOP As Short = 2

    Public Const B1_CHANNEL_INDEX As Short = 0
    Public Const B2_CHANNEL_INDEX As Short = 1


#End Region


#Region "Button Info Mask Bit Definitions"
#Region "Button Action Type Definitions"

    ' Button Action Definitions used in Get/SetButtonInfo()
    Public Const BUTTON_TYPE_HANDSFREE As Short = 0
    ''' <summary>
    ''' 0 is a real type (handsfree), so a zeroed button type reads as BUTTON_TYPE_HANDSFREE rather
    ''' than as empty.
    ''' </summary>
    Public Const BUTTON_TYPE_LINE As Short = 1
    Public Const BUTTON_TYPE_EXTERNAL_AUTODIAL As Short = 2
    Public Const BUTTON_TYPE_FEATURE As Short = 3
    Public Const BUTTON_TYPE_BLANK As Short = 4
    Public Const BUTTON_TYPE_INTERCOM As Short = 5
    Public Const BUTTON_TYPE_ANSWER_KEY As Short = 6
    Public Const BUTTON_TYPE_INTERNAL_AUTODIAL As Short = 7
    Public Const BUTTON_TYPE_TARGET_LINE As Short = 8
    Public Const BUTTON_TYPE_HUNT_GROUP As Short = 9
    ''' <summary>
    ''' BUTTON_TYPE_COUNT (10) is one past the last type, so a valid type t satisfies 0 &lt;= t &lt;
    ''' BUTTON_TYPE_COUNT. BUTTON_TYPE_VIRTUAL (&amp;H1000) lies outside that range and above 255,
    ''' so it cannot appear in the Byte buttonType field of tDnCallInfoItem.
    ''' </summary>
    Public Const BUTTON_TYPE_COUNT As Short = 10

    ' Not used in GetButtonInfo but is used SetButtonInfo to blank a virtual button
    Public Const BUTTON_TYPE_VIRTUAL As Short = &H1000


#End Region


#Region "Feature Button Type Definitions"
    ' used for setting features in CTE
    Public Const FEATURE_SPEED_DIAL As Short = 0
    ''' <summary>
    ''' Feature numbers are neither contiguous nor sorted: FEATURE_STATIC_TIME_AND_DATE (145) sits
    ''' among values in the 80s, and 19, 26, 27 and 35 to 40 have no name.
    ''' </summary>
    Public Const FEATURE_SEND_MESSAGE As Short = 1
    Public Const FEATURE_RING_AGAIN As Short = 2
    Public Const FEATURE_CONFERENCE_TRANSFER As Short = 3
    Public Const FEATURE_CALL_FORWARD As Short = 4
    Public Const FEATURE_LAST_NUMBER_REDIAL As Short = 5
    Public Const FEATURE_PAGE_GENERAL As Short = 6
    Public Const FEATURE_PAGE_ZONE As Short = 7
    Public Const FEATURE_PAGE_SPEAKER As Short = 8
    Public Const FEATURE_PAGE_SPEAKER_ZONE As Short = 9
    Public Const FEATURE_LINE_POOL As Short = 10
    Public Const FEATURE_REPLY_MESSAGE As Short = 11
    Public Const FEATURE_VOICE_CALL As Short = 12
    Public Const FEATURE_SAVED_NUMBER_REDIAL As Short = 13
    Public Const FEATURE_RESTRICTION_OVERRIDE As Short = 14
    Public Const FEATURE_PRIORITY_CALL As Short = 15
    Public Const FEATURE_TRANSFER As Short = 16
    Public Const FEATURE_LINK As Short = 17
    Public Const FEATURE_TIMED_RELEASE As Short = 18
    Public Const FEATURE_CALL_PARK As Short = 20
    Public Const FEATURE_GROUP_PICKUP As Short = 21
    Public Const FEATURE_DIRECTED_PICKUP As Short = 22
    Public Const FEATURE_CALL_TIMER As Short = 23
    Public Const FEATURE_PAUSE As Short = 24
    Public Const FEATURE_EXCLUSIVE_HOLD As Short = 25
    Public Const FEATURE_CAMP_ON As Short = 28
    Public Const FEATURE_PRIVACY_CONTROL As Short = 29
    Public Const FEATURE_LINE_REDIRECTION As Short = 30
    Public Const FEATURE_DO_NOT_DISTURB As Short = 31
    Public Const FEATURE_BACKGROUND_MUSIC As Short = 32
    Public Const FEATURE_SERVICE_MODES As Short = 33
    Public Const FEATURE_VOICE_CALL_PROHIBIT As Short = 34
    Public Const FEATURE_LANGUAGE_CHOICE As Short = 41
    Public Const FEATURE_CONTRAST As Short = 45
    Public Const FEATURE_CANCEL_SEND_MESSAGE As Short = 48
    Public Const FEATURE_CANCEL_MESSAGE_WAITING As Short = 52
    Public Const FEATURE_TRUNK_ANSWER As Short = 80
    Public Const FEATURE_CALL_QUEUEING As Short = 81
    Public Const FEATURE_GROUP_LISTEN As Short = 82
    Public Const FEATURE_SHOW_TIME As Short = 83
    Public Const FEATURE_WAIT_FOR_DIAL_TONE As Short = 84
    Public Const FEATURE_EXTERNAL_SPEAKER_MUSIC As Short = 85
    Public Const FEATURE_STATIC_TIME_AND_DATE As Short = 145
    Public Const FEATURE_RINGING_CALL As Short = 87
    Public Const FEATURE_LONG_TONES As Short = 88
    Public Const FEATURE_MAKE_BUSY As Short = 90
    Public Const FEATURE_CALL_INFORMATION As Short = 91
    Public Const FEATURE_CALL_LOG As Short = 92
    Public Const FEATURE_CALL_LOGIT As Short = 93
    Public Const FEATURE_SWCA_FIRST_FREE As Short = 100
    Public Const FEATURE_SWCA_OLDEST As Short = 101
    Public Const FEATURE_SWCA_NEWEST As Short = 108
    Public Const FEATURE_NORSTAR_CALL As Short = 117
    Public Const FEATURE_CALL_LOGS_AUTO_BUMPING As Short = 118
    Public Const FEATURE_ALTERNATE_RESTRICTIONS As Short = 122
    Public Const FEATURE_CALL_CHARGE_INDICATION As Short = 125
    Public Const FEATURE_ROUTING_SERVICE As Short = 127
    Public Const FEATURE_SERVICE_MODES_STATUS As Short = 129
    Public Const FEATURE_CCR_MODES As Short = 134
    Public Const FEATURE_SYSTEM_ANSWER_MODES As Short = 135

    ''' <summary>
    ''' These five use 154 to 158 but are listed out of numeric order.
    ''' </summary>
    Public Const FEATURE_HOSP_ALARM As Short = 158
    Public Const FEATURE_HOSP_RC_FROM_ROOM As Short = 155
    Public Const FEATURE_HOSP_ALARM_FROM_DESK As Short = 157
    Public Const FEATURE_HOSP_RC_FROM_DESK As Short = 154
    Public Const FEATURE_HOSP_RO_FROM_DESK As Short = 156

    Public Const FEATURE_ETSI_MALICIOUS_CALLID As Short = 159

    ''' <summary>
    ''' CP_EVENT is 0, so FEATURE_SWCA_1 to FEATURE_SWCA_16 are simply 236 to 251.
    ''' </summary>
    Public Const FEATURE_SWCA_1 As Short = (CP_EVENT + 236)
    Public Const FEATURE_SWCA_2 As Short = (CP_EVENT + 237)
    Public Const FEATURE_SWCA_3 As Short = (CP_EVENT + 238)
    Public Const FEATURE_SWCA_4 As Short = (CP_EVENT + 239)
    Public Const FEATURE_SWCA_5 As Short = (CP_EVENT + 240)
    Public Const FEATURE_SWCA_6 As Short = (CP_EVENT + 241)
    Public Const FEATURE_SWCA_7 As Short = (CP_EVENT + 242)
    Public Const FEATURE_SWCA_8 As Short = (CP_EVENT + 243)
    Public Const FEATURE_SWCA_9 As Short = (CP_EVENT + 244)
    Public Const FEATURE_SWCA_10 As Short = (CP_EVENT + 245)
    Public Const FEATURE_SWCA_11 As Short = (CP_EVENT + 246)
    Public Const FEATURE_SWCA_12 As Short = (CP_EVENT + 247)
    Public Const FEATURE_SWCA_13 As Short = (CP_EVENT + 248)
    Public Const FEATURE_SWCA_14 As Short = (CP_EVENT + 249)
    Public Const FEATURE_SWCA_15 As Short = (CP_EVENT + 250)
    Public Const FEATURE_SWCA_16 As Short = (CP_EVENT + 251)

    ''' <summary>
    ''' Int16 is the same type as Short. &amp;HB00 is 2816 and &amp;HB63 is 2915, the same bounds
    ''' that MIN_IP_FEATURE_STAR9_RANGE and MAX_IP_FEATURE_STAR9_RANGE hold.
    ''' </summary>
    Public Const FEATURE_IP_ENHANCED_SERVICES As Int16 = &HB00
    Public Const FEATURE_IP_HOT_DESKING As Int16 = &HB63


    ''' <summary>
    ''' Inclusive feature ranges in hex: &amp;H800 to &amp;H8FF (2048 to 2303), &amp;H900 to
    ''' &amp;H999 (2304 to 2457), &amp;H9A0 to &amp;H9AF, and &amp;HA00 to &amp;HA2B (2560 to 2603).
    ''' &amp;H999 is a hex value, so &amp;H99A to &amp;H99F lie between the application range and
    ''' the 9STAR range and belong to neither.
    ''' </summary>
    Public Const MIN_FEATURE_FIRST_9POUND_RANGE As Int16 = &H800
    Public Const MAX_FEATURE_FIRST_9POUND_RANGE As Int16 = &H8FF
    Public Const MIN_FEATURE_APPLICATION As Int16 = &H900
    Public Const MAX_FEATURE_APPLICATION As Int16 = &H999
    Public Const MIN_FEATURE_9STAR_RANGE As Int16 = &H9A0
    Public Const MAX_FEATURE_9STAR_RANGE As Int16 = &H9AF
    Public Const MIN_FEATURE_SECOND_9POUND_RANGE As Int16 = &HA00
    Public Const MAX_FEATURE_SECOND_9POUND_RANGE As Int16 = &HA2B
    ''' <summary>
    ''' The offset is &amp;HB00 - &amp;HA00 = &amp;H100 (256). Adding it moves the start of the
    ''' second 9POUND range onto MIN_IP_FEATURE_STAR9_RANGE, and moves its end &amp;HA2B to
    ''' &amp;HB2B, which is still inside the IP range that ends at &amp;HB63.
    ''' </summary>
    Public Const OFFSET_SECOND_9POUND_RANGE As Int16 = (&HB00 - &HA00)
    Public Const MIN_IP_FEATURE_STAR9_RANGE As Int16 = &HB00
    Public Const MAX_IP_FEATURE_STAR9_RANGE As Int16 = &HB63

#End Region


#Region "Button Keyset Numbers"

    Public Const MAX_NUMBER_OF_SET_BUTTONS As Short = 34
    Public Const MAX_NUMBER_OF_ADDON_BUTTONS As Short = 216
    Public Const NUMBER_OF_CAP_BUTTONS As Short = 48
    Public Const NUMBER_OF_KIM_BUTTONS As Short = 24

    Public Const NUMBER_OF_GEM_BUTTONS As Short = 18

    Public Const NUMBER_OF_LED_KEM_BUTTONS As Short = 18
    Public Const NUMBER_OF_LCD_KEM_BUTTONS As Short = 12

#End Region

#Region "Page Zone Values For BUTTON_TYPE_PAGING Buttons"

    ''' <summary>
    ''' The same numbers as M_PAGE_ALL and M_PAGE_ZONE_1 to M_PAGE_ZONE_6: 0 for all zones, then 1
    ''' to 6.
    ''' </summary>
    Public Const PAGE_ZONE_ALL As Short = 0
    Public Const FIRST_PAGE_ZONE As Short = 1
    Public Const LAST_PAGE_ZONE As Short = 6

#End Region

#End Region


#Region "Device Status Structures Definitions"

#Region "Device Status State Definitions"

    ' Call states
    Public Const CALL_IDLE As Short = &H0
    ''' <summary>
    ''' Call states step by &amp;H100, so each has a zero low byte; CALL_CONNECTED is &amp;H500
    ''' (1280), not 5. Compare tCallState.state with these constants, not with small numbers.
    ''' </summary>
    Public Const CALL_INITIATED As Short = &H100
    Public Const CALL_OFFERED As Short = &H200
    Public Const CALL_ORIGINATING As Short = &H300
    Public Const CALL_ALERTING As Short = &H400
    Public Const CALL_CONNECTED As Short = &H500
    Public Const CALL_APPEARANCE_CONNECTED As Short = &H600
    Public Const CALL_INVALID As Short = &H700

    ' Call Hold states
    Public Const NOT_HELD As Short = &H0
    ''' <summary>
    ''' The hold, conference, call type and presentation codes each restart at 0, so a value only
    ''' has meaning together with the field it came from, such as tCallState.holdType or
    ''' tCallState.confType.
    ''' </summary>
    Public Const NORMAL_HOLD As Short = &H1
    Public Const EXCLUSIVE_HOLD As Short = &H2

    ' Call Conference States
    Public Const NOT_CONFERENCED As Short = &H0
    Public Const CONF_CONSULT As Short = &H1
    Public Const CONF_MASTER As Short = &H2
    Public Const CONF_SLAVE As Short = &H3

    ' Call types
    Public Const UNSPECIFIED_CALL As Short = &H0
    Public Const VOICE_CALL As Short = &H1
    Public Const DATA_CALL As Short = &H2
    Public Const IVD_CALL As Short = &H3

    ' Caller presentation Status
    Public Const NOT_ABSENT As Short = &H0
    Public Const PRIVATE_CALL As Short = &H1
    Public Const OUT_OF_AREA As Short = &H2
    Public Const UNAVAILABLE As Short = &H3

#End Region

#End Region
#Region "Sizes Of Structures and Responses"

#Region "Application Level Constants"
    Public Const CLIENT_LIST_INFO_SIZE As Short = 256
#End Region

#Region "Remote Client TypeDefinitions"
    Public Const M_REMOTE_CLIENT_MACHINE_NAME As Short = 1
    Public Const M_REMOTE_CLIENT_IP_ADDRESS As Short = 2
    Public Const M_REMOTE_CLIENT_DOMAIN_USER As Short = 3
#End Region


#Region "min Max Remote Client Types"
    ''' <summary>
    ''' Inclusive bounds 1 to 3 for the remote client kinds listed just above.
    ''' </summary>
    Public Const MIN_REMOTE_CLIENT_TYPE As Short = M_REMOTE_CLIENT_MACHINE_NAME
    Public Const MAX_REMOTE_CLIENT_TYPE As Short = M_REMOTE_CLIENT_DOMAIN_USER
#End Region

#Region "Call Constants"
    Public Const CONFERENCE_MEMBER_LIST_SIZE As Short = 8

#End Region

#Region "Birth Death Types"
    ''' <summary>
    ''' Values 0, 1, 2, 5 and 9; 3, 4, 6, 7 and 8 have no name.
    ''' </summary>
    Public Const BIRTH_DEATH_TERM As Short = 0
    Public Const BIRTH_DEATH_CO As Short = 1
    Public Const BIRTH_DEATH_CPP As Short = 2
    Public Const BIRTH_DEATH_FUNC_TERM As Short = 5
    Public Const BIRTH_DEATH_ISDN_S_TRM As Short = 9
#End Region

#Region "Call Centre Response Definitions"
    ''' <summary>
    ''' These call-centre response codes are plain 0 to 17 with no group base added, unlike the
    ''' AGENT_EVENT-based CC_ event codes below; 13 and 14 have no name.
    ''' </summary>
    Public Const CC_AGENT_LOGIN_RESP As Short = 0
    Public Const CC_AGENT_LOGOUT_RESP As Short = 1
    Public Const CC_CHANGE_PASSWORD_RESP As Short = 2
    Public Const CC_GET_SKILL_SET_LIST_RESP As Short = 3
    Public Const CC_GET_SKILL_SET_LIST_RESP_EXT As Short = 4
    Public Const CC_GET_SKILL_SET_AVAIL_RESP As Short = 5
    Public Const CC_GET_SKILL_SET_AVAIL_RESP_EXT As Short = 6
    Public Const CC_SKILL_SET_LOGIN_RESP As Short = 7
    Public Const CC_SKILL_SET_LOGIN_RESP_EXT As Short = 8
    Public Const CC_SKILL_SET_LOGOUT_RESP As Short = 9
    Public Const CC_SKILL_SET_LOGOUT_RESP_EXT As Short = 10
    Public Const CC_GET_AGENT_STATUS_RESP As Short = 11
    Public Const CC_SET_AGENT_STATUS_RESP As Short = 12
    Public Const CC_SET_ACTIVITY_CODE_RESP As Short = 15
    Public Const CC_GET_ACTIVITY_CODE_LIST_RESP As Short = 16
    Public Const CC_GET_ACTIVITY_CODE_LIST_RESP_EXT As Short = 17
#End Region

#Region "Call Centre Event Definitions"
    ''' <summary>
    ''' AGENT_EVENT + 0 to 6, the same numbers that tEventTypes gives to CCAGENTLOGINRESP through
    ''' CCAGENTDEVICEINFOEVT.
    ''' </summary>
    Public Const CC_CONNECTION_STATUS As Short = AGENT_EVENT + 0
    Public Const CC_AGENT_STATUS_CHANGED As Short = AGENT_EVENT + 1
    Public Const CC_AGENT_LOGGED_OUT As Short = AGENT_EVENT + 2
    Public Const CC_SKILLSET_LOGIN As Short = AGENT_EVENT + 3
    Public Const CC_SKILLSET_LOGOUT As Short = AGENT_EVENT + 4
    Public Const CC_ACTIVITY_CODE_PROMPT_BEGIN As Short = AGENT_EVENT + 5
    Public Const CC_ACTIVITY_CODE_PROMPT_END As Short = AGENT_EVENT + 6

    ''' <summary>
    ''' Reasons 0 to 3, compared with the Short reason field of tCCAgentLoggedOutEvt.
    ''' </summary>
    Public Const CC_LOGGED_OUT_MANUAL As Short = 0
    Public Const CC_LOGGED_OUT_UNKNOWN As Short = 1
    Public Const CC_LOGGED_OUT_FORCED As Short = 2
    Public Const CC_LOGGED_OUT_AUTO As Short = 3

    Public Const CC_CONNECTION_ESTABLISHED As Short = 0
    Public Const CC_CONNECTION_LOST As Short = 1
    Public Const CC_CONNECTION_SHUTDOWN As Short = 2

    ''' <summary>
    ''' Status values of the same Short type that mbCCGetAgentStatus writes through pStatus.
    ''' </summary>
    Public Const CC_AGENT_STATUS_READY As Short = 0
    Public Const CC_AGENT_STATUS_NOT_READY As Short = 1
    Public Const CC_AGENT_STATUS_BREAK As Short = 2

    Public Const CC_ALL_SKILLSETS As Short = 0
#End Region

#Region "16bit Rouge DeviceInfo Structure Size"
    ''' <summary>
    ''' Byte counts of the packed native layouts, one byte per character. DeviceInfo_Size 90 is
    ''' featureCode 6 + five Shorts 10 + type 16 + dn 26 + name 26 + activeCallId 2 +
    ''' tDeviceInfoExtra 4. tQueryDeviceResp_Size and SessionStartedEvt_Size add a 2-byte deviceId
    ''' to make 92, and tAcquireResp_Size and tMonitorDeviceBeginResp_Size are 2 + 26 = 28.
    ''' </summary>
    Public Const SessionStartedEvt_Size As Integer = 92
    Public Const DeviceInfo_Size As Integer = 90
    Public Const tDeviceInfoExtra_Size As Integer = 4
    Public Const tMonitorDeviceBeginResp_Size As Integer = 28
    Public Const tQueryDeviceResp_Size As Integer = 92
    Public Const tAcquireResp_Size As Integer = 28

#End Region

#Region "Call Processing Events Structure Sizes"
    ''' <summary>
    ''' tCpInitiatedEvt_Size 40 is two Short ids plus tCallInfo_Size 36 (2 + 2 + 32), and
    ''' tCpOriginatedEvt_Size 42 adds a reason Short. tCpNotifyEvt_Size 38 is three Shorts and 32
    ''' characters, tCpDigitEvt_size 7 is two Shorts, two Bytes and one character, and
    ''' tCpRejectEvt_Size 14 is three Shorts and 8 characters.
    ''' </summary>
    Public Const tCpInitiatedEvt_Size As Integer = 40
    Public Const tCpDigitEvt_size As Integer = 7
    Public Const tCpOriginatedEvt_Size As Integer = 42
    Public Const tCpNotifyEvt_Size As Integer = 38
    Public Const tCpOfferedEvt_Size As Integer = 60
    Public Const tCpRejectEvt_Size As Integer = 14

#End Region
#Region "Device Event Structure Sizes"
    ''' <summary>
    ''' tDeviceDoNotDisturbEvt_Size 4 is two Shorts and tDeviceEnabledEvt_Size 2 is one.
    ''' </summary>
    Public Const tDeviceDoNotDisturbEvt_Size As Integer = 4
    Public Const tDeviceEnableCallForwardEvt_Size As Integer = 30
    Public Const tDeviceEnabledEvt_Size As Integer = 2
    Public Const tDeviceDnCallInfoEvt_Size As Integer = 63
    Public Const tDnCallInfo_Size As Integer = 61
    ''' <summary>
    ''' tDnCallInfoItem_size 59 is label 8 + name 26 + buttonType 1 + callId 2 + madnStatus 1 +
    ''' callLocation 1 + madnActiveLocation 8 + bitsCapable 2 + tCallState 10. A count Short before
    ''' it makes tDnCallInfo_Size 61, and a deviceId before that makes tDeviceDnCallInfoEvt_Size 63.
    ''' </summary>
    Public Const tDnCallInfoItem_size As Integer = 59
    ''' <summary>
    ''' tMwiInfo_Size 8 is action 2 + featureId 4 + mwiCount 2, which holds only with Pack 1;
    ''' tDeviceMsgWaitingEvt_Size 12 adds two Shorts in front.
    ''' </summary>
    Public Const tMwiInfo_Size As Integer = 8
    Public Const tDeviceMsgWaitingEvt_Size As Integer = 12

#End Region

#Region "QueryCall Structures"
    ' Call Information Event indicating in the QueryCall Structure
    ' and the MWI Info Structure from the device status
    Public Const tCpCallInfoEvt_Size As Integer = 546
    ''' <summary>
    ''' tQueryCall_Size 542 is myEnd 86 + farEnd 86 + rerouteInfo 56 + callbackDn 26 + callKind 2 +
    ''' callState 10 + prevDeviceId 2 + lineInfo 38 + dnisDigits 11 + callData 225.
    ''' tQueryCallResp_Size and tCpCallInfoEvt_Size add deviceId and callId to make 546.
    ''' </summary>
    Public Const tCallInfo_Size As Integer = 36
    Public Const tQueryCall_Size As Integer = 542
    ''' <summary>
    ''' tCallEnd_Size 86 is deviceId 2 + dn 26 + name 26 + callDn 32, and tRerouteInfo_Size 56 is
    ''' deviceId 2 + dn 26 + name 26 + reason 2.
    ''' </summary>
    Public Const tCallEnd_Size As Integer = 86
    Public Const tRerouteInfo_Size As Integer = 56
    Public Const tCallState_Size As Integer = 10
    ''' <summary>
    ''' tLineInfo_Size 38 is two Shorts, a 26-character DN and an 8-character name.
    ''' </summary>
    Public Const tLineInfo_Size As Integer = 38
    Public Const tCallData_Size As Integer = 45
    ''' <summary>
    ''' One more than MAX_CALLDATA_SIZE; tCallData_Size 45 is these 43 characters plus the 2-byte
    ''' label.
    ''' </summary>
    Public Const MAX_CALLDATA_SIZE_PLUS_ONE As Integer = 43
    Public Const tQueryCallResp_Size As Integer = 546

#End Region

#Region "CC Event & Response Structure Sizes"
    Public Const tCCAgentLoginResp_Size As Integer = 21
    ''' <summary>
    ''' tCCAgentLogoutResp_Size 10 is transactionId 4 + retCode 2 + agentId 4 under Pack 1, and
    ''' tCCAgentLoggedOutEvt_Size 6 is agentId 4 + reason 2.
    ''' </summary>
    Public Const tCCAgentLogoutResp_Size As Integer = 10
    Public Const tCCAgentLoggedOutEvt_Size As Integer = 6

#End Region
#End Region


#Region "Cte Api Function Declarations"

    ''' <summary>
    ''' Each function returns a Short result code to compare with MS_OKAY and the ME_, MS_ and MW_
    ''' constants. String arguments are marked LPStr (ANSI), since the Declare's own string marshaling
    ''' is not available under Mono; a ByRef string reaches the library as a pointer to its pointer.
    ''' </summary>
    Public Declare Function mbDeregisterApplication Lib "CteApi.dll" (ByVal applId As Integer) As Short
    ''' <summary>
    ''' Each Declare binds to the entry of the same name in CteApi.dll, and that binding is resolved
    ''' on the first call, so a missing DLL or entry point shows up only then, as a
    ''' DllNotFoundException or EntryPointNotFoundException.
    ''' </summary>
    Public Declare Function mbGetDeviceListEx Lib "CteApi.dll" (<MarshalAs(UnmanagedType.LPStr)> ByRef pDeviceList As String, ByVal bitMap As Short, ByVal deviceListSize As Short) As Short
    ''' <summary>
    ''' tHuntGroupList is passed by reference, so its huntGroup array is marshaled as 30 fixed
    ''' entries of 18 bytes each (8 + 8 + 2 under Pack 1), 540 bytes in all; pNumberOfHuntGroups
    ''' reports a count separately from that fixed block.
    ''' </summary>
    Public Declare Function mbGetHuntGroupList Lib "CteApi.dll" (ByRef pNumberOfHuntGroups As Short, ByRef pHuntGroupList As tHuntGroupList) As Short
    ''' <summary>
    ''' Because the string is passed ByRef, the text the library returns comes back in the same
    ''' String variable; the Short size argument travels with it.
    ''' </summary>
    Public Declare Function mbQueryServerVersion Lib "CteApi.dll" (<MarshalAs(UnmanagedType.LPStr)> ByRef pServerVersion As String, ByVal serverVersionSize As Short) As Short
    ''' <summary>
    ''' pApplId comes back as a signed Integer, the same type mbDeregisterApplication takes as
    ''' applId, and the window handle is passed as a 32-bit Integer rather than an IntPtr.
    ''' </summary>
    Public Declare Function mbRegisterApplication Lib "CteApi.dll" (ByVal hApplWindow As Integer, <MarshalAs(UnmanagedType.LPStr)> ByRef pApplName As String, ByRef pApplId As Integer) As Short
    ''' <summary>
    ''' service is a Short and pairs with the M_SERVICE_ codes, which M_SERVICE_MIN and
    ''' M_SERVICE_MAX bound.
    ''' </summary>
    Public Declare Function mbRegisterService Lib "CteApi.dll" (ByVal service As Short) As Short
    Public Declare Function mlSetIpcNetworkAddress Lib "CteApi.dll" (ByRef pBuffer As Byte) As Short
    ''' <summary>
    ''' The library keeps only a function pointer made from the delegate, and that pointer does not
    ''' keep the delegate alive. The caller must hold the Delegate_EventMsgHandler in a field for as
    ''' long as events may arrive, or the garbage collector can reclaim it and a later callback
    ''' fails.
    ''' </summary>
    Public Declare Function mlOnEventMsg Lib "CteApi.dll" (ByVal msgClass As Byte, ByVal handler As Delegate_EventMsgHandler) As Short
    ''' <summary>
    ''' The same entry point, with the handler passed as a plain Integer, so nothing is marshaled
    ''' for it and there is no delegate to keep alive.
    ''' </summary>
    Public Declare Function mlOnEventMsg Lib "CteApi.dll" (ByVal msgClass As Byte, ByVal handler As Integer) As Short
    ''' <summary>
    ''' priority is a Byte, so the Short M_..._PRIORITY constants (1 to 15) have to be narrowed
    ''' before the call.
    ''' </summary>
    Public Declare Function mtAcquire Lib "CteApi.dll" (<MarshalAs(UnmanagedType.LPStr)> ByRef pDeviceName As String, ByVal priority As Byte, ByRef pTransactionId As Integer) As Short
    Public Declare Function mtAnswerCall Lib "CteApi.dll" (ByVal deviceId As Short, ByVal callId As Short, ByRef pTransactionId As Integer) As Short
    Public Declare Function mtConnectCalls Lib "CteApi.dll" (ByVal deviceId As Short, ByVal callId1 As Short, ByVal callId2 As Short, ByRef pTransactionId As Integer) As Short
    Public Declare Function mtDisableCallForward Lib "CteApi.dll" (ByVal deviceId As Short, <MarshalAs(UnmanagedType.LPStr)> ByRef pDestDeviceName As String, ByRef pTransactionId As Integer) As Short
    ''' <summary>
    ''' The mb forms of disconnect and unhold take no pTransactionId, while their mt counterparts
    ''' return one through a ByRef Integer; both return a Short result code.
    ''' </summary>
    Public Declare Function mbDisconnectCall Lib "CteApi.dll" (ByVal deviceId As Short, ByVal callId As Short) As Short
    Public Declare Function mtDisconnectCall Lib "CteApi.dll" (ByVal deviceId As Short, ByVal callId As Short, ByRef pTransactionId As Integer) As Short
    Public Declare Function mtEnableCallForward Lib "CteApi.dll" (ByVal deviceId As Short, <MarshalAs(UnmanagedType.LPStr)> ByRef pDestinationNumber As String, ByRef pTransactionId As Integer) As Short
    ''' <summary>
    ''' holdType is a Byte; M_HOLD_NORMAL (19) and M_HOLD_EXCLUSIVE (20) fit in it after narrowing.
    ''' </summary>
    Public Declare Function mtHoldCall Lib "CteApi.dll" (ByVal deviceId As Short, ByVal callId As Short, ByVal holdType As Byte, ByRef pTransactionId As Integer) As Short
    Public Declare Function mtJoinCalls Lib "CteApi.dll" (ByVal deviceId As Short, ByVal callId1 As Short, ByVal callId2 As Short, ByRef pTransactionId As Integer) As Short
    Public Declare Function mtMakeCall Lib "CteApi.dll" (ByVal deviceId As Short, <MarshalAs(UnmanagedType.LPStr)> ByRef pDialDeviceName As String, <MarshalAs(UnmanagedType.LPStr)> ByRef pCallFacility As String, ByRef pTransactionId As Integer) As Short
    Public Declare Function mtMonitorDeviceBegin Lib "CteApi.dll" (<MarshalAs(UnmanagedType.LPStr)> ByRef pDeviceName As String, ByRef pTransactionId As Integer) As Short
    Public Declare Function mtMonitorDeviceEnd Lib "CteApi.dll" (ByVal deviceId As Short, ByRef pTransactionId As Integer) As Short
    Public Declare Function mtPickupCall Lib "CteApi.dll" (ByVal deviceId As Short, <MarshalAs(UnmanagedType.LPStr)> ByRef pDeviceName As String, ByRef pTransactionId As Integer) As Short
    Public Declare Function mtPickupCallByCallId Lib "CteApi.dll" (ByVal deviceId As Short, ByVal callId As Short, ByRef pTransactionId As Integer) As Short
    Public Declare Function mtQueryCall Lib "CteApi.dll" (ByVal deviceId As Short, ByVal callId As Short, ByRef pTransactionId As Integer) As Short
    ''' <summary>
    ''' wantedInfoMask is a Short, so any Or of the M_DEVICE_ info flags, at most 31, fits in it.
    ''' </summary>
    Public Declare Function mtQueryDevice Lib "CteApi.dll" (ByVal deviceId As Short, ByVal wantedInfoMask As Short, ByRef pTransactionId As Integer) As Short
    Public Declare Function mtRedirectCall Lib "CteApi.dll" (ByVal deviceId As Short, ByVal callId As Short, <MarshalAs(UnmanagedType.LPStr)> ByRef pDeviceName As String, ByRef pTransactionId As Integer) As Short
    Public Declare Function mtRelease Lib "CteApi.dll" (ByVal deviceId As Short, ByRef pTransactionId As Integer) As Short
    Public Declare Function mtSetDoNotDisturb Lib "CteApi.dll" (ByVal deviceId As Short, ByVal status As Short, ByRef pTransactionId As Integer) As Short
    Public Declare Function mtTransferCall Lib "CteApi.dll" (ByVal deviceId As Short, ByVal callId As Short, <MarshalAs(UnmanagedType.LPStr)> ByRef pDeviceName As String, ByRef pTransactionId As Integer) As Short
    Public Declare Function mtTransmitDigits Lib "CteApi.dll" (ByVal deviceId As Short, ByVal callId As Short, <MarshalAs(UnmanagedType.LPStr)> ByRef pDigits As String, ByRef pTransactionId As Integer) As Short
    Public Declare Function mbUnholdCall Lib "CteApi.dll" (ByVal deviceId As Short, ByVal callId As Short) As Short
    Public Declare Function mtUnholdCall Lib "CteApi.dll" (ByVal deviceId As Short, ByVal callId As Short, ByRef pTransactionId As Integer) As Short
    Public Declare Function mtWriteAndStopSession Lib "CteApi.dll" (ByVal deviceId As Short, <MarshalAs(UnmanagedType.LPStr)> ByRef pTransientMsg As String, ByVal tone As Short, ByRef pTransactionId As Integer) As Short
    ''' <summary>
    ''' agentId in the matching tCCAgentLoginResp is an Integer, the same type that mtCCAgentLogout
    ''' and mbCCGetAgentStatus take as agentId.
    ''' </summary>
    Public Declare Function mtCCAgentLogin Lib "CteApi.dll" (<MarshalAs(UnmanagedType.LPStr)> ByRef pAgent As String, <MarshalAs(UnmanagedType.LPStr)> ByRef pPassword As String, <MarshalAs(UnmanagedType.LPStr)> ByRef pSetDN As String, ByRef pTransactionId As Integer) As Short
    Public Declare Function mtCCAgentLogout Lib "CteApi.dll" (ByVal agentId As Integer, ByRef pTransactionId As Integer) As Short
    Public Declare Function mbCCGetAgentStatus Lib "CteApi.dll" (ByVal agentId As Integer, ByRef pStatus As Short) As Short
    ''' <summary>
    ''' pEvent passes a whole tVbEventMessage by reference, an 8-byte header plus the 2000-byte
    ''' tData payload; the text comes back in pEventText next to its Short size.
    ''' </summary>
    Public Declare Function mlGetEventText Lib "CteApi.dll" (ByRef pEvent As tVbEventMessage, <MarshalAs(UnmanagedType.LPStr)> ByRef pEventText As String, ByVal eventTextSize As Short) As Short

    ''' <summary>
    ''' appId and data are UInteger, while mbRegisterApplication returns the application id as a
    ''' signed Integer, so comparing the two needs a conversion such as CUInt.
    ''' </summary>
    Public Delegate Sub Delegate_EventMsgHandler(ByRef EventMsg As tVbEventMessage, ByVal appId As UInteger, ByVal data As UInteger)

#End Region


#Region "Structures for some of the Cte Control Calls in the CTEAPI.DLL"

    ''' <summary>
    ''' deviceId plus a 26-character name, 28 bytes as tAcquireResp_Size records; with no
    ''' StructLayout attribute, the structure uses the default sequential layout.
    ''' </summary>
    Public Structure tAcquireResp
        Dim deviceId As Short
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=DN_SIZE)> _
        <VBFixedString(26)> _
        Dim name() As Char
    End Structure


    ''' <summary>
    ''' Pack 1 with ANSI characters makes each entry 18 bytes: dn at offset 0, Name at 8 and
    ''' numberOfExtensions at 16.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, Pack:=1, CharSet:=CharSet.Ansi)> _
    Public Structure tHuntGroupInfo
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=8)> _
        Dim dn() As Char

        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=8)> _
        Dim Name() As Char

        Dim numberOfExtensions As Short

    End Structure

    ''' <summary>
    ''' A fixed block of MAX_NUM_OF_HUNT_GROUPS (30) entries, 540 bytes, which mbGetHuntGroupList
    ''' fills alongside a separate count.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, Pack:=1, CharSet:=CharSet.Ansi)> _
    Public Structure tHuntGroupList
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=MAX_NUM_OF_HUNT_GROUPS)> _
       Dim huntGroup() As tHuntGroupInfo
    End Structure

    ''' <summary>
    ''' Under Pack 1 the fields sit at transactionId 0, retCode 4, agentId 6, Agent 10 and setDn 19,
    ''' so agentId is not aligned to 4 bytes. Without Pack 1 the marshaler would add padding before
    ''' agentId, and every later offset would shift.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, Pack:=1, CharSet:=CharSet.Ansi)> _
    Public Structure tCCAgentLoginResp
        Dim transactionId As Integer
        Dim retCode As Short
        Dim agentId As Integer
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=CC_AGENT_ID_SIZE)> _
        Dim Agent() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=INTERNAL_DN_SIZE)> _
        Dim setDn() As Char

    End Structure

    ''' <summary>
    ''' The same first three fields at the same offsets as tCCAgentLoginResp (0, 4 and 6), 10 bytes
    ''' in all.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, Pack:=1, CharSet:=CharSet.Ansi)> _
    Public Structure tCCAgentLogoutResp
        Dim transactionId As Integer
        Dim retCode As Short
        Dim agentId As Integer
    End Structure

    ''' <summary>
    ''' agentId at offset 0 and a Short reason at 4, 6 bytes; the reason compares with the
    ''' CC_LOGGED_OUT_ constants.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, Pack:=1, CharSet:=CharSet.Ansi)> _
    Public Structure tCCAgentLoggedOutEvt
        Dim agentId As Integer
        Dim reason As Short
    End Structure
#End Region

#Region "Event Data Structures"

    ''' <summary>
    ''' A label Short followed by 43 characters, 45 bytes. tQueryCall.callData is a flat
    ''' 225-character array sized as five of these, not an array of this structure. If the five
    ''' entries are stored in order, entry k (0 to 4) takes characters k * 45 to k * 45 + 44, with
    ''' its label in the first two; entry 2, for example, starts at 90.
    ''' </summary>
    Public Structure tCallData
        Dim label As Short
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=MAX_CALLDATA_SIZE_PLUS_ONE)> _
        Dim callData() As Char
    End Structure

    ''' <summary>
    ''' deviceId, dn, name and callDn in that order, 86 bytes; tQueryCall embeds it twice, as myEnd
    ''' and farEnd.
    ''' </summary>
    Public Structure tCallEnd
        Dim deviceId As Short
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=DN_SIZE)> _
        Dim dn() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=DN_NAME_SIZE)> _
        Dim name() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=LDN_SIZE)> _
        Dim callDn() As Char
    End Structure

    ''' <summary>
    ''' origDeviceId, the callKind wrapper and a 32-character callDn, 36 bytes; tCpInitiatedEvt,
    ''' tCpOfferedEvt and tCpOriginatedEvt each embed it.
    ''' </summary>
    Public Structure tCallInfo
        Dim origDeviceId As Short
        Dim callKind As tCallKind
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=LDN_SIZE)> _
        <VBFixedString(32)> _
        Dim callDn() As Char
    End Structure

    ''' <summary>
    ''' Wraps one Short of bit flags so that tCallInfo and tQueryCall share the same 2-byte field
    ''' type.
    ''' </summary>
    Public Structure tCallKind
        Dim bitfield As Short
    End Structure

    ''' <summary>
    ''' state takes the CALL_ values, holdType the NOT_HELD group and confType the conference
    ''' states. The two Bytes sit at offsets 6 and 7, which leaves otherConfCallId at offset 8 on a
    ''' 2-byte boundary, so this structure is 10 bytes with or without packing.
    ''' </summary>
    Public Structure tCallState
        Dim state As Short
        Dim holdType As Short
        Dim confType As Short
        Dim pageType As Byte
        Dim pageZone As Byte
        Dim otherConfCallId As Short
    End Structure

    ''' <summary>
    ''' Two ids and a full tQueryCall, 546 bytes, the same layout as tQueryCallResp.
    ''' </summary>
    Public Structure tCpCallInfoEvt
        Dim deviceId As Short
        Dim callId As Short
        Dim queryCall As tQueryCall
    End Structure

    Public Structure tCpConferenceEvt
        Dim deviceId As Short
        Dim callId As Short
        Dim callId2 As Short
    End Structure

    ''' <summary>
    ''' reason compares with the CP_CONN_ constants and can be labelled with cteGetText("REASON",
    ''' reason).
    ''' </summary>
    Public Structure tCpConnectedEvt
        Dim deviceId As Short
        Dim callId As Short
        Dim reason As Short
    End Structure

    ''' <summary>
    ''' Two Shorts, two Bytes and a one-character digit array, 7 bytes; digitDirection compares with
    ''' M_OUTBOUND_DIGITS and M_INBOUND_DIGITS.
    ''' </summary>
    Public Structure tCpDigitEvt
        Dim deviceId As Short
        Dim callId As Short
        Dim digitDirection As Byte
        Dim digitCount As Byte
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=1)> _
        <VBFixedString(1)> _
        Dim digit() As Char
    End Structure

    Public Structure tCpDisconnectEvt
        Dim deviceId As Short
        Dim callId As Short
        Dim reason As Short
    End Structure

    Public Structure tCpHoldEvt
        Dim deviceId As Short
        Dim callId As Short
    End Structure

    ''' <summary>
    ''' Two Short ids followed by tCallInfo, 40 bytes as tCpInitiatedEvt_Size records.
    ''' </summary>
    Public Structure tCpInitiatedEvt
        Dim deviceId As Short
        Dim callId As Short
        Dim callInfo As tCallInfo
    End Structure

    ''' <summary>
    ''' Reason compares with the CP_NOTIFY_ constants, all of which cteGetText can label; 38 bytes.
    ''' </summary>
    Public Structure tCpNotifyEvt
        Dim deviceId As Short
        Dim callId As Short
        Dim Reason As Short
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=LDN_SIZE)> _
        <VBFixedString(32)> _
        Dim callDn() As Char
    End Structure

    ''' <summary>
    ''' reason compares with the CP_OFFER_ constants; the three Shorts after callInfo have the same
    ''' names as prevDeviceId in tQueryCall and the line fields in tLineInfo.
    ''' </summary>
    Public Structure tCpOfferedEvt
        Dim deviceId As Short
        Dim callId As Short
        Dim reason As Short
        Dim callInfo As tCallInfo
        Dim prevDeviceId As Short
        Dim externalLine As Short
        Dim internalLine As Short
    End Structure

    ''' <summary>
    ''' reason compares with the CP_ORIG_ constants; 42 bytes.
    ''' </summary>
    Public Structure tCpOriginatedEvt
        Dim deviceId As Short
        Dim callId As Short
        Dim reason As Short
        Dim callInfo As tCallInfo
    End Structure

    ''' <summary>
    ''' reason compares with the CP_REJECT_ values. rejectingDn is INTERNAL_DN_SIZE (8) characters,
    ''' not DN_SIZE, which gives 14 bytes.
    ''' </summary>
    Public Structure tCpRejectEvt
        Dim deviceId As Short
        Dim callId As Short
        Dim reason As Short
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=INTERNAL_DN_SIZE)> _
        <VBFixedString(8)> _
        Dim rejectingDn() As Char
    End Structure

    Public Structure tCpSplitConferenceCallEvt
        Dim deviceId As Short
        Dim callId As Short
    End Structure

    Public Structure tCpTransferCompleteEvt
        Dim deviceId As Short
        Dim callId As Short
        Dim reason As Short
    End Structure

    Public Structure tCpTransferEvt
        Dim deviceId As Short
        Dim callId As Short
    End Structure

    ''' <summary>
    ''' Carries a second call id, like tCpConferenceEvt; tCpTransferEvt has only one.
    ''' </summary>
    Public Structure tCpTransferImmedEvt
        Dim deviceId As Short
        Dim callId As Short
        Dim callId2 As Short
    End Structure

    Public Structure tCpUnholdEvt
        Dim deviceId As Short
        Dim callId As Short
    End Structure

    ''' <summary>
    ''' The payload after the 8-byte header of tVbEventMessage, MAX_TELEVENT_SIZE - 48 = 2000 bytes,
    ''' enough for the largest structure recorded here, the 546-byte tQueryCallResp and
    ''' tCpCallInfoEvt. Since the payload is raw bytes, a typed structure is obtained by copying
    ''' those bytes into it, for example through a pinned buffer and Marshal.PtrToStructure.
    ''' </summary>
    Public Structure tData
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=MAX_TELEVENT_SIZE - 48)> _
        <VBFixedArray(2000)> _
        Dim Data() As Byte
    End Structure

    ''' <summary>
    ''' deviceId followed by tDnCallInfo, 63 bytes.
    ''' </summary>
    Public Structure tDeviceDnCallInfoEvt
        Dim deviceId As Short
        Dim dnCallInfo As tDnCallInfo
    End Structure

    Public Structure tDeviceDoNotDisturbEvt
        Dim deviceId As Short
        Dim State As Short
    End Structure

    Public Structure tDeviceEnableCallForwardEvt
        Dim deviceId As Short
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=DN_SIZE)> _
        <VBFixedString(26)> _
        Dim dn() As Char
    End Structure

    Public Structure tDeviceEnabledEvt
        Dim deviceId As Short
    End Structure

#Region " Device Info structure definition "
    ''' <summary>
    ''' 90 bytes, in order: featureCode, five display Shorts, type, dn, name, activeCallId and
    ''' extra. language compares with the M_ language codes, and type, once trimmed to its content,
    ''' with the M_DEV_TYPE_ strings.
    ''' </summary>
    Public Structure tDeviceInfo
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=FEATURE_CODE_SIZE)> _
        <VBFixedString(6)> _
        Dim featureCode() As Char
        Dim language As Short
        Dim displayRows As Short
        Dim displayColumns As Short
        Dim softkeyRows As Short
        Dim softkeyColumns As Short
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=DEVICE_TYPE_SIZE)> _
        <VBFixedString(16)> _
        Dim type() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=DN_SIZE)> _
        <VBFixedString(26)> _
        Dim dn() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=DN_NAME_SIZE)> _
        <VBFixedString(26)> _
        Dim name() As Char
        Dim activeCallId As Short
        Dim extra As tDeviceInfoExtra
    End Structure

    ' The tDeviceInfoExtra has to be in a separate structure because of the way VB
    ' handles fixed length character strings
    Public Structure tDeviceInfoExtra
        ''' <summary>
        ''' Two Shorts carrying 32 bits of flags in two halves; each half is signed, so a set top
        ''' bit reads as a negative Short.
        ''' </summary>
        Dim bitfieldLow As Short
        Dim bitfieldHigh As Short
    End Structure
#End Region

    ''' <summary>
    ''' State compares with DEVICE_MSG_WAITING_ON and DEVICE_MSG_WAITING_OFF; mwiInfo starts at
    ''' offset 4, 12 bytes in all.
    ''' </summary>
    Public Structure tDeviceMsgWaitingEvt
        Dim deviceId As Short
        Dim State As Short
        Dim mwiInfo As tMwiInfo
    End Structure

    ''' <summary>
    ''' count comes before a single tDnCallInfoItem, 61 bytes; the structure has room for one item
    ''' only.
    ''' </summary>
    Public Structure tDnCallInfo

        Dim count As Short

        Dim item As tDnCallInfoItem

    End Structure

    ''' <summary>
    ''' Pack 1 places the fields at label 0, name 8, buttonType 34, callId 35, madnStatus 37,
    ''' callLocation 38, madnActiveLocation 39, bitsCapable 47 and callState 49, 59 bytes in all.
    ''' callId and bitsCapable start at odd offsets, which only Pack 1 allows; default alignment
    ''' would add padding and move every later field.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, Pack:=1, CharSet:=CharSet.Ansi)> _
    Public Structure tDnCallInfoItem
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=INTERNAL_DN_SIZE)> _
        <VBFixedString(8)> _
        Dim label() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=DN_NAME_SIZE)> _
        <VBFixedString(26)> _
        Dim name() As Char
        Dim buttonType As Byte
        Dim callId As Short
        Dim madnStatus As Byte
        Dim callLocation As Byte
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=INTERNAL_DN_SIZE)> _
        <VBFixedString(8)> _
        Dim madnActiveLocation() As Char
        Dim bitsCapable As Short
        Dim callState As tCallState
    End Structure

    ''' <summary>
    ''' The same 8-byte header as tVbEventMessage, with the payload typed as 2000 characters instead
    ''' of a tData of bytes.
    ''' </summary>
    Public Structure tEventMsg
        Dim eventLength As Short
        Dim clientId As Short
        Dim pktType As Byte
        Dim eventClass As Byte
        Dim eventType As Short
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=MAX_TELEVENT_SIZE - 48)> _
        <VBFixedString(2000)> _
        Dim Data() As Char
    End Structure

    ''' <summary>
    ''' Two line numbers, a 26-character DN and an 8-character name, 38 bytes.
    ''' </summary>
    Public Structure tLineInfo
        Dim externalLine As Short
        Dim internalLine As Short
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=DN_SIZE)> _
        Dim internalLineDn() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=INTERNAL_DN_SIZE)> _
        Dim internalLineName() As Char
    End Structure

    ''' <summary>
    ''' deviceId and the 26-character deviceName, 28 bytes as tMonitorDeviceBeginResp_Size records.
    ''' </summary>
    Public Structure tMonitorDeviceBeginResp
        Dim deviceId As Short
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=DN_SIZE)> _
        <VBFixedString(26)> _
        Dim deviceName() As Char
    End Structure

    Public Structure tMonitorDeviceEndResp
        Dim deviceId As Short
    End Structure

    ''' <summary>
    ''' Pack 1 keeps featureId at offset 2, right after action, and mwiCount at 6, 8 bytes as
    ''' tMwiInfo_Size records. Default alignment would move featureId to offset 4 and grow the
    ''' structure to 12 bytes.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, Pack:=1, CharSet:=CharSet.Ansi)> _
    Public Structure tMwiInfo
        Dim action As Short
        Dim featureId As Integer
        Dim mwiCount As Short
    End Structure

    ''' <summary>
    ''' The offsets follow from the sizes: myEnd at 0, farEnd at 86, rerouteInfo at 172, callbackDn
    ''' at 228, callKind at 254, callState at 256, prevDeviceId at 266, lineInfo at 268, dnisDigits
    ''' at 306 and callData at 317, ending at 542.
    ''' </summary>
    Public Structure tQueryCall
        Dim myEnd As tCallEnd
        Dim farEnd As tCallEnd
        Dim rerouteInfo As tRerouteInfo
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=DN_SIZE)> _
        Dim callbackDn() As Char
        Dim callKind As tCallKind
        Dim callState As tCallState
        Dim prevDeviceId As Short
        Dim lineInfo As tLineInfo
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=DNIS_SIZE)> _
        Dim dnisDigits() As Char
        ''' <summary>
        ''' The length is computed in place as tCallData_Size * MAX_LABELS_PER_CALL = 45 * 5 = 225
        ''' characters.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=tCallData_Size * MAX_LABELS_PER_CALL)> _
           Dim callData() As Char
    End Structure

    ''' <summary>
    ''' deviceId, callId and the 542-byte tQueryCall, 546 bytes.
    ''' </summary>
    Public Structure tQueryCallResp
        Dim deviceId As Short
        Dim callId As Short
        Dim queryCall As tQueryCall
    End Structure

    ''' <summary>
    ''' deviceId plus tDeviceInfo, 92 bytes as tQueryDeviceResp_Size records.
    ''' </summary>
    Public Structure tQueryDeviceResp
        Dim deviceId As Short
        Dim deviceInfo As tDeviceInfo
    End Structure

    Public Structure tQuerySwitchTimeResp
        Dim time As tTime
    End Structure

    ''' <summary>
    ''' reason is a Short that holds the REROUTE_ and CALLBACK_ numbers, including the negative
    ''' REROUTE_UNKNOWN and NOT_REROUTED.
    ''' </summary>
    Public Structure tRerouteInfo
        Dim deviceId As Short
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=DN_SIZE)> _
        Dim dn() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=DN_NAME_SIZE)> _
        Dim name() As Char
        Dim reason As Short
    End Structure

    ''' <summary>
    ''' The same layout as tQueryDeviceResp, deviceId plus tDeviceInfo, 92 bytes as
    ''' SessionStartedEvt_Size records.
    ''' </summary>
    Public Structure tSessionStartedEvt
        Dim deviceId As Short
        Dim deviceInfo As tDeviceInfo
    End Structure

    Public Structure tSessionStoppedEvt
        Dim deviceId As Short
    End Structure

#Region " Time and Date structure definition "
    ''' <summary>
    ''' TimeYear is a Short and each of the other five fields is a single Char, 7 bytes when each
    ''' Char marshals as one ANSI byte.
    ''' </summary>
    Public Structure tTime
        Dim TimeYear As Short
        Dim TimeMonth As Char
        Dim TimeDate As Char
        Dim TimeHour As Char
        Dim TimeMinute As Char
        Dim TimeSecond As Char
    End Structure
#End Region

#End Region

#Region "Trace Utility Structure Definitions"
#Region " VB event info structure definition "
    ''' <summary>
    ''' Short fields plus a 4-byte transactionId; retCode is a Short like the Declare results and
    ''' compares with the same ME_ codes.
    ''' </summary>
    Public Structure tVbEventInfo
        Dim eventType As Short
        Dim eventName As Short
        Dim eventLength As Short
        Dim eventClass As Short
        Dim transactionId As Integer
        Dim retCode As Short
    End Structure
#End Region

#Region " VB event message structure definition "
    ''' <summary>
    ''' A header of eventLength, clientId, pktType, eventClass and eventType, 8 bytes, followed by
    ''' the 2000-byte tData. eventType And EVENT_TYPE_MASK gives the tEventTypes group, and
    ''' eventClass is the Byte that tEventClasses values are compared with.
    ''' </summary>
    Public Structure tVbEventMessage
        Dim eventLength As Short
        Dim clientId As Short
        Dim pktType As Byte
        Dim eventClass As Byte
        Dim eventType As Short
        Dim eventData As tData
    End Structure
#End Region
#End Region

#Region "Control Return Code Strings"
    ''' <summary>
    ''' Returns a label chosen by the kind named in typ. typ is upper-cased only for the Select, so
    ''' the fallback keeps the caller's casing: ("reason", 47) matches no Case and returns
    ''' "reason-47". Any typ other than LOCALSTATE, REASON or FAILURE also goes to that fallback.
    ''' </summary>
    Function cteGetText(typ As String, Value As Short) As String
        Select Case UCase(typ)
            Case "LOCALSTATE"
                ' Choose is 1-based, so Value + 2 maps -1 to "None", 0 to "", 1 to "Initiate" and
                ' so on up to 6, "Failed". For Value below -1 or above 6, Choose returns Nothing,
                ' and the function then returns Nothing instead of the typ-Value fallback; 0
                ' likewise returns an empty string rather than the fallback.
                Return (Choose(Value + 2, "None", "", "Initiate", "Alerting", "Connect", "Hold", "Queued", "Failed"))
            Case "REASON"
                ' Reasons from several event kinds share one Select, so each number has exactly
                ' one label no matter which event supplied it; a value with no Case leaves the
                ' Select and reaches the final Return.
                Select Case Value
                    'Connected Events
                    Case 0 : Return ("Normal")
                    ' 0 and 1 are the CP_CONN_NORMAL and CP_CONN_OFF_NET numbers; 0 returns
                    ' "Normal", as does 2 below.
                    Case 1 : Return ("Off network")
                    Case 34 : Return ("Call pickup")
                    Case 48 : Return ("Park callback")
                    Case 54 : Return ("Park retrieved")
                    Case 55 : Return ("Camp callback")
                    Case 53 : Return ("Answered")
                    Case 56 : Return ("Page")
                    Case 57 : Return ("Conference server")

                        'Disconnected Reason
                    Case 2 : Return ("Normal")
                    ' 2 to 10, 16 to 18, 29 and 30 are the CP_DISC_ numbers.
                    Case 3 : Return ("Transfer")
                    Case 4 : Return ("Immediate transfer")
                    Case 5 : Return ("Audit")
                    Case 6 : Return ("Answered")
                    Case 7 : Return ("Hunt group")
                    Case 8 : Return ("Hunt group overflow")
                    Case 9 : Return ("Page")
                    Case 10 : Return ("Page timeout")
                    Case 29 : Return ("Camped")
                    Case 30 : Return ("Parked")
                    Case 16 : Return ("CO conference")
                    Case 17 : Return ("Transfer to conference")
                    Case 18 : Return ("Conference end")

                        'Notify Events
                    Case 32 : Return ("Device active")
                    ' The CP_NOTIFY_ numbers 32, 33 and 38 to 44.
                    Case 33 : Return ("Page")
                    Case 38 : Return ("Madn idle")
                    Case 39 : Return ("Madn held")
                    Case 40 : Return ("Madn active")
                    Case 41 : Return ("Pool busy")
                    Case 42 : Return ("Pool available")
                    Case 43 : Return ("Line idle")
                    Case 44 : Return ("Line active")

                        'Originated Events
                    Case 11 : Return ("Normal")
                    ' 11 to 14 are the first four CP_ORIG_ numbers; 11 returns "Normal" again, the
                    ' label already given to 0 and 2.
                    Case 12 : Return ("Off network")
                    Case 13 : Return ("Trunk off network")
                    Case 14 : Return ("Page")
                End Select

            Case "FAILURE"
                ' The Case numbers are the ME_ error codes, because CTE_ERROR_BASE is 0;
                ' ME_ALREADY_ACQUIRED is 10, for example. 0 is the value of MS_OKAY, but here it
                ' returns "Unknown". Status and warning codes such as MS_QUEUE_EMPTY (1024) or
                ' MW_DEST_BUSY (2561) have no Case and come back as typ, "-" and the number.
                Select Case Value
                    Case 0 : Return ("Unknown")
                    Case 10 : Return ("Already acquired")
                    Case 8 : Return ("Already active")
                    Case 41 : Return ("Already answered")
                    Case 57 : Return ("Already blocking")
                    Case 60 : Return ("Already forwarded")
                    Case 19 : Return ("Already monitored")
                    Case 109 : Return ("Already parked")
                    Case 7 : Return ("Already registered")
                    Case 13 : Return ("Bad bitfield")
                    Case 39 : Return ("Bad callid state")
                    Case 53 : Return ("Bad dn")
                    Case 56 : Return ("Bad feature state")
                    Case 73 : Return ("Bad ilg call state")
                    Case 228 : Return ("Bad packet type")
                    Case 3 : Return ("Bad parameter")
                    Case 110 : Return ("Bad park code")
                    Case 111 : Return ("Bad park code prefix")
                    Case 59 : Return ("Bad ringagain offerid")
                    Case 225 : Return ("Bad server connection")
                    Case 108 : Return ("Call camp denied")
                    Case 34 : Return ("Call collision")
                    Case 51 : Return ("Call not external")
                    Case 102 : Return ("Call park denied")
                    Case 103 : Return ("Call park full")
                    Case 43 : Return ("Call parked")
                    Case 107 : Return ("Call pickup denied")
                    Case 72 : Return ("Calls disallowed")
                    Case 227 : Return ("Client resource error")
                    Case 9 : Return ("Command failed")
                    Case 42 : Return ("Conf already active")
                    Case 45 : Return ("Conf failed")
                    Case 44 : Return ("Conf not allowed")
                    Case 99 : Return ("Connect failed")
                    Case 229 : Return ("Connection disallowed by user")
                    Case 1 : Return ("Cte not installed")
                    Case 85 : Return ("Cte not ready")
                    Case 101 : Return ("Ctx park denied")
                    Case 71 : Return ("Data invalid")
                    Case 112 : Return ("Dest busy")
                    Case 32 : Return ("Dest not responding")
                    Case 113 : Return ("Dest out of service")
                    Case 20 : Return ("Device not responding")
                    Case 50 : Return ("Dial failed")
                    Case 66 : Return ("Disable set failed")
                    Case 48 : Return ("Disconnect failed")
                    Case 131 : Return ("Dn active")
                    Case 129 : Return ("Dn in use")
                    Case 130 : Return ("Dn table full")
                    Case 98 : Return ("Dnd timeout")
                    Case 67 : Return ("Enable set failed")
                    Case 55 : Return ("Far end hold")
                    Case 30 : Return ("Feat code can steal")
                    Case 21 : Return ("Feat code in use")
                    Case 28 : Return ("Feat code not assigned")
                    Case 27 : Return ("Feat code table busy")
                    Case 26 : Return ("Feat code table full")
                    Case 46 : Return ("Hold failed")
                    Case 62 : Return ("Incoming only")
                    Case 87 : Return ("Invalid appl password")
                    Case 15 : Return ("Invalid callid")
                    Case 4 : Return ("Invalid class")
                    Case 14 : Return ("Invalid devid")
                    Case 86 : Return ("Invalid line")
                    Case 88 : Return ("Invalid server password")
                    Case 37 : Return ("Line active here")
                    Case 33 : Return ("Make call failed")
                    Case 114 : Return ("Max calldata")
                    Case 64 : Return ("Mute not enabled")
                    Case 68 : Return ("Mwi table full")
                    Case 17 : Return ("No avail devid")
                    Case 252 : Return ("No buffer memory")
                    Case 40 : Return ("No call appearance")
                    Case 104 : Return ("No call parked")
                    Case 115 : Return ("No calldata")
                    Case 23 : Return ("No dialpad")
                    Case 65 : Return ("No disa appearance")
                    Case 89 : Return ("No disc sup on lines")
                    Case 24 : Return ("No display buttons")
                    Case 251 : Return ("No event")
                    Case 29 : Return ("No feat code memory")
                    Case 76 : Return ("No free dn")
                    Case 74 : Return ("No free intercoms")
                    Case 255 : Return ("No heap memory")
                    Case 63 : Return ("No line active")
                    Case 52 : Return ("No line appearance")
                    Case 36 : Return ("No lines")
                    Case 16 : Return ("No memory")
                    Case 80 : Return ("No override")
                    Case 254 : Return ("No state memory")
                    Case 58 : Return ("No system support")
                    Case 5 : Return ("Not acquired")
                    Case 61 : Return ("Not forwarded")
                    Case 250 : Return ("Not found")
                    Case 18 : Return ("Not monitored")
                    Case 6 : Return ("Not registered")
                    Case 2 : Return ("Not supported")
                    Case 82 : Return ("Override already set")
                    Case 81 : Return ("Override failed")
                    Case 83 : Return ("Override no calls")
                    Case 84 : Return ("Override no free ic")
                    Case 35 : Return ("Own dn")
                    Case 105 : Return ("Page denied")
                    Case 106 : Return ("Paging busy")
                    Case 70 : Return ("Prompt rejected")
                    Case 69 : Return ("Prompt table full")
                    Case 54 : Return ("Query failed")
                    Case 97 : Return ("Queue flushed")
                    Case 253 : Return ("Queue overflow")
                    Case 75 : Return ("Request denied")
                    Case 226 : Return ("Response timeout")
                    Case 128 : Return ("Server busy")
                    Case 224 : Return ("Server not found")
                    Case 100 : Return ("Session not supported")
                    Case 12 : Return ("Session rejected")
                    Case 31 : Return ("Session released")
                    Case 11 : Return ("Session suspended")
                    Case 230 : Return ("Shutdown pending")
                    Case 49 : Return ("Split failed")
                    Case 96 : Return ("Timeout")
                    Case 38 : Return ("Too many digits")
                    Case 22 : Return ("Too many registered")
                    Case 47 : Return ("Unhold failed")
                End Select
        End Select
        ' The shared fallback for every path that has not returned yet; & turns the Short into its
        ' decimal text, so ("FAILURE", 1024) gives "FAILURE-1024".
        Return typ & "-" & Value
    End Function

#End Region

End Module
