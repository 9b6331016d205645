''' <summary>
''' The TAPI 2 constants (tapi.h, tspi.h) that the TAPI parts name, and lineInitializeEx's parameters. This one file is compiled into
''' 017 and into the parts that drive a TAPI service provider (006, 007, 030, 032, 034) and the
''' managed TAPI library 029.
''' </summary>
Partial Public Module TapiDef

    ''' <summary>lineInitializeEx's options; hEvent is the event handle it returns.</summary>
    <Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential)>
    Public Structure LINEINITIALIZEEXPARAMS
        ''' <summary>
        ''' Six 32-bit fields laid out in order, 24 bytes, as the 32-bit tapi32.dll expects.
        ''' dwTotalSize must hold that size before the call, and dwOptions takes one of the
        ''' LINEINITIALIZEEXOPTION values below.
        ''' </summary>
        Public dwTotalSize, dwNeededSize, dwUsedSize, dwOptions, hEvent, dwCompletionKey As Integer
    End Structure

    ' Line messages
    Public Const LINE_ADDRESSSTATE As Integer = 0
    ''' <summary>
    ''' Message ids are plain numbers, not bit flags, so a handler compares LINEMESSAGE.dwMessageID
    ''' with equality rather than masking it.
    ''' </summary>
    Public Const LINE_CALLINFO As Integer = 1
    Public Const LINE_CALLSTATE As Integer = 2
    Public Const LINE_CLOSE As Integer = 3
    Public Const LINE_DEVSPECIFIC As Integer = 4
    Public Const LINE_DEVSPECIFICFEATURE As Integer = 5
    Public Const LINE_LINEDEVSTATE As Integer = 8
    Public Const LINE_REPLY As Integer = 12
    Public Const PHONE_STATE As Integer = 18
    Public Const LINE_CREATE As Integer = 19
    Public Const LINE_AGENTSPECIFIC As Integer = 21
    Public Const LINE_AGENTSTATUS As Integer = 22
    Public Const LINE_APPNEWCALL As Integer = 23
    Public Const LINE_REMOVE As Integer = 25
    ''' <summary>Provider to TAPI only (tspi.h): dwParam1 is the provider's handle of the new call.</summary>
    Public Const LINE_NEWCALL As Integer = 500

    ' Call states
    Public Const LINECALLSTATE_IDLE As Integer = &H1
    ''' <summary>
    ''' Like IDLE above, each call state is a single bit, so one mask tests several: state And
    ''' (LINECALLSTATE_IDLE Or LINECALLSTATE_DISCONNECTED), a mask of &amp;H4001, is nonzero for
    ''' either state.
    ''' </summary>
    Public Const LINECALLSTATE_OFFERING As Integer = &H2
    Public Const LINECALLSTATE_ACCEPTED As Integer = &H4
    Public Const LINECALLSTATE_DIALTONE As Integer = &H8
    Public Const LINECALLSTATE_DIALING As Integer = &H10
    Public Const LINECALLSTATE_RINGBACK As Integer = &H20
    Public Const LINECALLSTATE_BUSY As Integer = &H40
    Public Const LINECALLSTATE_CONNECTED As Integer = &H100
    Public Const LINECALLSTATE_PROCEEDING As Integer = &H200
    Public Const LINECALLSTATE_ONHOLD As Integer = &H400
    Public Const LINECALLSTATE_CONFERENCED As Integer = &H800
    Public Const LINECALLSTATE_ONHOLDPENDCONF As Integer = &H1000
    Public Const LINECALLSTATE_ONHOLDPENDTRANSFER As Integer = &H2000
    Public Const LINECALLSTATE_DISCONNECTED As Integer = &H4000
    ''' <summary>
    ''' VB.NET reads the literal &amp;H8000 as the positive Integer 32768, not a negative 16-bit
    ''' value, so it matches the DWORD bit that TAPI reports.
    ''' </summary>
    Public Const LINECALLSTATE_UNKNOWN As Integer = &H8000

    Public Const LINECALLORIGIN_OUTBOUND As Integer = &H1
    Public Const LINECALLORIGIN_INTERNAL As Integer = &H2
    Public Const LINECALLORIGIN_EXTERNAL As Integer = &H4
    Public Const LINECALLORIGIN_UNKNOWN As Integer = &H10
    Public Const LINECALLORIGIN_UNAVAIL As Integer = &H20

    Public Const LINECALLREASON_DIRECT As Integer = &H1
    Public Const LINECALLREASON_PICKUP As Integer = &H10
    Public Const LINECALLREASON_UNPARK As Integer = &H20
    Public Const LINECALLREASON_REDIRECT As Integer = &H40
    Public Const LINECALLREASON_TRANSFER As Integer = &H100

    Public Const LINEDISCONNECTMODE_NORMAL As Integer = &H1
    Public Const LINEDISCONNECTMODE_BUSY As Integer = &H20
    Public Const LINEDISCONNECTMODE_BLOCKED As Integer = &H20000

    ''' <summary>
    ''' These are bits for the dwLineStates and dwAddressStates masks of lineSetStatusMessages, and
    ''' they also mark what changed in LINE_LINEDEVSTATE and LINE_ADDRESSSTATE messages.
    ''' </summary>
    Public Const LINEDEVSTATE_INSERVICE As Integer = &H40
    Public Const LINEDEVSTATE_OUTOFSERVICE As Integer = &H80
    Public Const LINEADDRESSSTATE_FORWARD As Integer = &H40

    ''' <summary>
    ''' Bits of a call's feature mask. A set bit means the matching line function may be used in the
    ''' call's present state; for example, a nonzero mask And &amp;H80 permits lineDrop.
    ''' </summary>
    Public Const LINECALLFEATURE_ANSWER As Integer = &H4
    Public Const LINECALLFEATURE_BLINDTRANSFER As Integer = &H8
    Public Const LINECALLFEATURE_DIAL As Integer = &H40
    Public Const LINECALLFEATURE_DROP As Integer = &H80
    Public Const LINECALLFEATURE_GENERATEDIGITS As Integer = &H200
    Public Const LINECALLFEATURE_GENERATETONE As Integer = &H400
    Public Const LINECALLFEATURE_HOLD As Integer = &H800
    Public Const LINECALLFEATURE_REDIRECT As Integer = &H20000
    Public Const LINECALLFEATURE_SETUPCONF As Integer = &H1000000
    Public Const LINECALLFEATURE_SETUPTRANSFER As Integer = &H2000000
    Public Const LINECALLFEATURE_UNHOLD As Integer = &H8000000

    ''' <summary>
    ''' Bits that arrive in dwParam1 of LINE_CALLINFO and tell which parts of the call information
    ''' changed. One message can carry several; &amp;H18000, for example, is CALLERID Or CALLEDID.
    ''' </summary>
    Public Const LINECALLINFOSTATE_MEDIAMODE As Integer = &H10
    Public Const LINECALLINFOSTATE_APPSPECIFIC As Integer = &H20
    Public Const LINECALLINFOSTATE_CALLID As Integer = &H40
    Public Const LINECALLINFOSTATE_NUMOWNERINCR As Integer = &H800
    Public Const LINECALLINFOSTATE_NUMOWNERDECR As Integer = &H1000
    Public Const LINECALLINFOSTATE_NUMMONITORS As Integer = &H2000
    Public Const LINECALLINFOSTATE_CALLERID As Integer = &H8000
    Public Const LINECALLINFOSTATE_CALLEDID As Integer = &H10000

    Public Const LINECALLPARTYID_NAME As Integer = &H4
    Public Const LINECALLPARTYID_ADDRESS As Integer = &H8
    ''' <summary>
    ''' Values for lineOpen's dwPrivileges and for lineSetCallPrivilege. They can be combined, so
    ''' MONITOR Or OWNER is &amp;H6.
    ''' </summary>
    Public Const LINECALLPRIVILEGE_MONITOR As Integer = &H2
    Public Const LINECALLPRIVILEGE_OWNER As Integer = &H4

    Public Const LINEADDRESSSHARING_PRIVATE As Integer = &H1
    Public Const LINEADDRCAPFLAGS_DIALED As Integer = &H20
    Public Const LINEADDRCAPFLAGS_ORIGOFFHOOK As Integer = &H40
    Public Const LINEADDRFEATURE_FORWARD As Integer = &H1
    Public Const LINEADDRFEATURE_MAKECALL As Integer = &H2
    Public Const LINEADDRFEATURE_PICKUP As Integer = &H4

    Public Const LINEAGENTSTATE_LOGGEDOFF As Integer = &H1
    Public Const LINEAGENTSTATE_NOTREADY As Integer = &H2
    Public Const LINEAGENTSTATE_READY As Integer = &H4

    Public Const LINEPARKMODE_DIRECTED As Integer = &H1
    Public Const LINETRANSFERMODE_CONFERENCE As Integer = &H2

    Public Const LINEINITIALIZEEXOPTION_USEHIDDENWINDOW As Integer = 1
    Public Const LINEINITIALIZEEXOPTION_USEEVENT As Integer = 2

    ''' <summary>
    ''' VB.NET reads these 32-bit hex literals as negative Integers, so BADDEVICEID is -2147483646
    ''' and any result below zero is a failure. Asynchronous line functions instead return a
    ''' positive request id, whose outcome arrives later in LINE_REPLY.
    ''' </summary>
    Public Const LINEERR_BADDEVICEID As Integer = &H80000002
    Public Const LINEERR_INVALCALLHANDLE As Integer = &H80000018
    Public Const LINEERR_INVALLINEHANDLE As Integer = &H8000002B
    Public Const LINEERR_INVALPARAM As Integer = &H80000032
    Public Const LINEERR_INVALTRANSFERMODE As Integer = &H8000003F
    Public Const LINEERR_NODEVICE As Integer = &H80000042
    Public Const LINEERR_OPERATIONFAILED As Integer = &H80000048
    Public Const LINEERR_OPERATIONUNAVAIL As Integer = &H80000049
    Public Const LINEERR_STRUCTURETOOSMALL As Integer = &H8000004D
    ''' <summary>
    ''' Three names for the same zero success result, so callers can compare against whichever one
    ''' they use.
    ''' </summary>
    Public Const LINEERR_NONE As Integer = 0
    Public Const TAPI_SUCCESS As Integer = 0
    Public Const ERROR_SUCCESS As Integer = 0

End Module
