' Gives the drivers one shared set of TAPI line structures and two helpers that read and write
' their variable parts. Each structure is a run of four-byte Integer fields, and most have a
' character buffer after them, so a string in it is found through its Size and Offset fields.
' getCallText reads such a string from the buffer seen as a String. AddNextData writes one into
' the buffer at a running offset that the caller carries from call to call. The enums give typed
' names to TapiDef constants, with two values given as literals.
Imports System.Runtime.InteropServices

''' <summary>
''' The TAPI line structures as the drivers read them: the fixed part of tapi.h, then a buffer that
''' holds the variable part, one byte per character, so that an offset the provider returns, less
''' the size of the fixed part, is a position in the buffer. This one file is compiled into 017
''' (tapi32.dll) and into the parts that drive a TAPI service provider (006, 007, 030, 032, 034).
''' </summary>
''' <remarks>
''' The buffers are declared U1 in a Unicode layout: Mono copies the Char arrays of an Ansi layout
''' as UTF-8 text, which ends at the first NUL and so loses every string after it.
''' </remarks>
Partial Public Module TapiCommon

    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)>
    Public Structure LINEADDRESSCAPS
        ''' <summary>
        ''' Forty-four Integer fields of four bytes each make the 176 bytes before mem. Adding,
        ''' removing or reordering a field moves the buffer and shifts every position computed
        ''' against it. The marshalled size is 176 + 4000 = 4176 bytes.
        ''' </summary>
        Public dwTotalSize, dwNeededSize, dwUsedSize, dwLineDeviceID As Integer
        Public dwAddressSize, dwAddressOffset, dwDevSpecificSize, dwDevSpecificOffset As Integer
        Public dwAddressSharing, dwAddressStates, dwCallInfoStates, dwCallerIDFlags, dwCalledIDFlags As Integer
        Public dwConnectedIDFlags, dwRedirectionIDFlags, dwRedirectingIDFlags, dwCallStates As Integer
        Public dwDialToneModes, dwBusyModes, dwSpecialInfo, dwDisconnectModes As Integer
        Public dwMaxNumActiveCalls, dwMaxNumOnHoldCalls, dwMaxNumOnHoldPendingCalls As Integer
        Public dwMaxNumConference, dwMaxNumTransConf, dwAddrCapFlags, dwCallFeatures As Integer
        Public dwRemoveFromConfCaps, dwRemoveFromConfState, dwTransferModes, dwParkModes As Integer
        Public dwForwardModes, dwMaxForwardEntries, dwMaxSpecificEntries, dwMinFwdNumRings, dwMaxFwdNumRings As Integer
        Public dwMaxCallCompletions, dwCallCompletionConds, dwCallCompletionModes, dwNumCompletionMessages As Integer
        Public dwCompletionMsgTextEntrySize, dwCompletionMsgTextSize, dwCompletionMsgTextOffset As Integer
        ''' <summary>Starts at offset 176.</summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=4000, ArraySubType:=UnmanagedType.U1)> Public mem() As Char
    End Structure

    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)>
    Public Structure LINEDEVCAPS
        ''' <summary>
        ''' Fifty-nine Integer fields give the 236-byte fixed part, and the buffer adds 1400, for
        ''' 1636 bytes in all.
        ''' </summary>
        Public dwTotalSize, dwNeededSize, dwUsedSize As Integer
        Public dwProviderInfoSize, dwProviderInfoOffset, dwSwitchInfoSize, dwSwitchInfoOffset As Integer
        Public dwPermanentLineID, dwLineNameSize, dwLineNameOffset, dwStringFormat As Integer
        Public dwAddressModes, dwNumAddresses, dwBearerModes, dwMaxRate, dwMediaModes As Integer
        Public dwGenerateToneModes, dwGenerateToneMaxNumFreq, dwGenerateDigitModes As Integer
        Public dwMonitorToneMaxNumFreq, dwMonitorToneMaxNumEntries, dwMonitorDigitModes As Integer
        Public dwGatherDigitsMinTimeout, dwGatherDigitsMaxTimeout As Integer
        Public dwMedCtlDigitMaxListSize, dwMedCtlMediaMaxListSize, dwMedCtlToneMaxListSize, dwMedCtlCallStateMaxListSize As Integer
        Public dwDevCapFlags, dwMaxNumActiveCalls, dwAnswerMode, dwRingModes, dwLineStates As Integer
        Public dwUUIAcceptSize, dwUUIAnswerSize, dwUUIMakeCallSize, dwUUIDropSize, dwUUISendUserUserInfoSize, dwUUICallInfoSize As Integer
        ''' <summary>MinDialParams, MaxDialParams and DefaultDialParams: pause, speed, digit duration, dial tone wait.</summary>
        Public dwMinDialPause, dwMinDialSpeed, dwMinDigitDuration, dwMinWaitForDialtone As Integer
        Public dwMaxDialPause, dwMaxDialSpeed, dwMaxDigitDuration, dwMaxWaitForDialtone As Integer
        Public dwDefaultDialPause, dwDefaultDialSpeed, dwDefaultDigitDuration, dwDefaultWaitForDialtone As Integer
        Public dwNumTerminals, dwTerminalCapsSize, dwTerminalCapsOffset As Integer
        Public dwTerminalTextEntrySize, dwTerminalTextSize, dwTerminalTextOffset As Integer
        Public dwDevSpecificSize, dwDevSpecificOffset As Integer
        ''' <summary>Starts at offset 236.</summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=1400, ArraySubType:=UnmanagedType.U1)> Public mem() As Char
    End Structure

    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)>
    Public Structure LINECALLINFO
        ''' <summary>
        ''' Seventy-seven Integer fields give the 308-byte fixed part; the caller ID, called ID,
        ''' connected ID and other Size/Offset pairs point past it into Text.
        ''' </summary>
        Public dwTotalSize, dwNeededSize, dwUsedSize, hLine, dwLineDeviceID, dwAddressID As Integer
        Public dwBearerMode, dwRate, dwMediaMode, dwAppSpecific, dwCallID, dwRelatedCallID As Integer
        Public dwCallParamFlags, dwCallStates, dwMonitorDigitModes, dwMonitorMediaModes As Integer
        Public dwDialPause, dwDialSpeed, dwDigitDuration, dwWaitForDialtone As Integer
        Public dwOrigin, dwReason, dwCompletionID, dwNumOwners, dwNumMonitors, dwCountryCode, dwTrunk As Integer
        Public dwCallerIDFlags, dwCallerIDSize, dwCallerIDOffset, dwCallerIDNameSize, dwCallerIDNameOffset As Integer
        Public dwCalledIDFlags, dwCalledIDSize, dwCalledIDOffset, dwCalledIDNameSize, dwCalledIDNameOffset As Integer
        Public dwConnectedIDFlags, dwConnectedIDSize, dwConnectedIDOffset, dwConnectedIDNameSize, dwConnectedIDNameOffset As Integer
        Public dwRedirectionIDFlags, dwRedirectionIDSize, dwRedirectionIDOffset, dwRedirectionIDNameSize, dwRedirectionIDNameOffset As Integer
        Public dwRedirectingIDFlags, dwRedirectingIDSize, dwRedirectingIDOffset, dwRedirectingIDNameSize, dwRedirectingIDNameOffset As Integer
        Public dwAppNameSize, dwAppNameOffset, dwDisplayableAddressSize, dwDisplayableAddressOffset As Integer
        Public dwCalledPartySize, dwCalledPartyOffset, dwCommentSize, dwCommentOffset, dwDisplaySize, dwDisplayOffset As Integer
        Public dwUserUserInfoSize, dwUserUserInfoOffset, dwHighLevelCompSize, dwHighLevelCompOffset As Integer
        Public dwLowLevelCompSize, dwLowLevelCompOffset, dwChargingInfoSize, dwChargingInfoOffset As Integer
        Public dwTerminalModesSize, dwTerminalModesOffset, dwDevSpecificSize, dwDevSpecificOffset As Integer
        Public dwCallTreatment, dwCallDataSize, dwCallDataOffset As Integer
        ''' <summary>Starts at offset 308.</summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=4000, ArraySubType:=UnmanagedType.U1)> Public Text() As Char
    End Structure

    <StructLayout(LayoutKind.Sequential)>
    Public Structure LINECALLSTATUS
        ''' <summary>
        ''' Nine Integer fields make 36 bytes. This buffer is plain Byte with no CharSet, so it
        ''' holds raw bytes rather than characters, and mem(0) sits at offset 36.
        ''' </summary>
        Public dwTotalSize, dwNeededSize, dwUsedSize, dwCallState, dwCallStateMode As Integer
        Public dwCallPrivilege, dwCallFeatures, dwDevSpecificSize, dwDevSpecificOffset As Integer
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=2000)> Public mem() As Byte
    End Structure

    ''' <summary>
    ''' The fixed part is followed by the first entry of the forward list (dwForwardOffset 64).
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)>
    Public Structure LINEADDRESSSTATUS
        ''' <summary>
        ''' These first sixteen fields end at byte 64, which is where dwForwardOffset points.
        ''' </summary>
        Public dwTotalSize, dwNeededSize, dwUsedSize, dwNumInUse As Integer
        Public dwNumActiveCalls, dwNumOnHoldCalls, dwNumOnHoldPendCalls, dwAddressFeatures As Integer
        Public dwNumRingsNoAnswer, dwForwardNumEntries, dwForwardSize, dwForwardOffset As Integer
        Public dwTerminalModesSize, dwTerminalModesOffset, dwDevSpecificSize, dwDevSpecificOffset As Integer
        ''' <summary>
        ''' These six fields are that first forward entry; their 24 bytes bring the buffer's start
        ''' to 88, and the entry's own Offset fields point into mem.
        ''' </summary>
        Public dwForwardMode, dwCallerAddressSize, dwCallerAddressOffset, dwDestCountryCode As Integer
        Public dwDestAddressSize, dwDestAddressOffset As Integer
        ''' <summary>Starts at offset 88.</summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=976, ArraySubType:=UnmanagedType.U1)> Public mem() As Char
    End Structure

    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)>
    Public Structure LINEDEVSTATUS
        ''' <summary>
        ''' Twenty-two Integer fields make 88 bytes, and the buffer brings the whole to 1088.
        ''' </summary>
        Public dwTotalSize, dwNeededSize, dwUsedSize, dwNumOpens, dwOpenMediaModes As Integer
        Public dwNumActiveCalls, dwNumOnHoldCalls, dwNumOnHoldPendCalls, dwLineFeatures As Integer
        Public dwNumCallCompletions, dwRingMode, dwSignalLevel, dwBatteryLevel, dwRoamMode As Integer
        Public dwDevStatusFlags, dwTerminalModesSize, dwTerminalModesOffset, dwDevSpecificSize, dwDevSpecificOffset As Integer
        Public dwAvailableMediaModes, dwAppInfoSize, dwAppInfoOffset As Integer
        ''' <summary>Starts at offset 88.</summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=1000, ArraySubType:=UnmanagedType.U1)> Public mem() As Char
    End Structure

    ''' <summary>
    ''' A forward list of one entry (LINEFORWARD of TAPI 3.1), followed by the buffer for its
    ''' addresses at offset 40.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)>
    Public Structure LINEFORWARDLIST
        ''' <summary>
        ''' Ten Integer fields, two for the list and eight for its single entry, give the 40 bytes;
        ''' the entry's caller and destination offsets point into mem, for 432 bytes in all.
        ''' </summary>
        Public dwTotalSize, dwNumEntries As Integer
        Public dwForwardMode, dwCallerAddressSize, dwCallerAddressOffset, dwDestCountryCode As Integer
        Public dwDestAddressSize, dwDestAddressOffset, dwCallerAddressType, dwDestAddressType As Integer
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=392, ArraySubType:=UnmanagedType.U1)> Public mem() As Char
    End Structure

    <StructLayout(LayoutKind.Sequential)>
    Public Structure LINECALLPARAMS
        ''' <summary>
        ''' Twenty-eight Integer fields make 112 bytes, with no buffer after them, so any string
        ''' these Offset fields name is not held in this structure.
        ''' </summary>
        Public dwTotalSize, dwBearerMode, dwMinRate, dwMaxRate, dwMediaMode, dwCallParamFlags As Integer
        Public dwAddressMode, dwAddressID, dwDialPause, dwDialSpeed, dwDigitDuration, dwWaitForDialtone As Integer
        Public dwOrigAddressSize, dwOrigAddressOffset, dwDisplayableAddressSize, dwDisplayableAddressOffset As Integer
        Public dwCalledPartySize, dwCalledPartyOffset, dwCommentSize, dwCommentOffset As Integer
        Public dwUserUserInfoSize, dwUserUserInfoOffset, dwHighLevelCompSize, dwHighLevelCompOffset As Integer
        Public dwLowLevelCompSize, dwLowLevelCompOffset, dwDevSpecificSize, dwDevSpecificOffset As Integer
    End Structure

    <StructLayout(LayoutKind.Sequential)>
    Public Structure LINECALLLIST
        ''' <summary>
        ''' This is only the six-field header of 24 bytes; the entries that dwCallsOffset names are
        ''' not part of the structure.
        ''' </summary>
        Public dwTotalSize, dwNeededSize, dwUsedSize, dwCallsNumEntries, dwCallsSize, dwCallsOffset As Integer
    End Structure

    ''' <summary>
    ''' Each member takes its value from TapiDef, so a member cast to Integer equals the constant
    ''' the provider sends.
    ''' </summary>
    Public Enum LineCallState
        LINECALLSTATE_OFFERING = TapiDef.LINECALLSTATE_OFFERING
        LINECALLSTATE_DIALTONE = TapiDef.LINECALLSTATE_DIALTONE
        LINECALLSTATE_DIALING = TapiDef.LINECALLSTATE_DIALING
        LINECALLSTATE_ONHOLD = TapiDef.LINECALLSTATE_ONHOLD
    End Enum

    Public Enum LineCallOrigin
        LINECALLORIGIN_OUTBOUND = TapiDef.LINECALLORIGIN_OUTBOUND
        LINECALLORIGIN_CONFERENCE = &H40
    End Enum

    Public Enum LineCallReason
        LINECALLREASON_DIRECT = TapiDef.LINECALLREASON_DIRECT
        LINECALLREASON_PICKUP = TapiDef.LINECALLREASON_PICKUP
        LINECALLREASON_UNPARK = TapiDef.LINECALLREASON_UNPARK
        LINECALLREASON_REDIRECT = TapiDef.LINECALLREASON_REDIRECT
        LINECALLREASON_TRANSFER = TapiDef.LINECALLREASON_TRANSFER
        LINECALLREASON_REMINDER = &H200
    End Enum

    ''' <summary>
    ''' Reads one string from sText, starting at the 1-based position iStart, for at most iLength
    ''' characters. It stops at the first NUL and trims the result. Whether the text has one or two
    ''' bytes per character is judged from the character after the first: a NUL there means two-byte
    ''' text, and every second character is then skipped. Example: with "A", NUL, "B", NUL, NUL,
    ''' iStart 1 and iLength 6, it reads A, jumps to 3, reads B, jumps to 5, meets NUL and returns
    ''' "AB".
    ''' </summary>
    Public Function getCallText(ByVal sText As String, ByVal iStart As Integer, ByVal iLength As Integer) As String
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ TapiDevice.getCallText") : Resume Next
L1:
        Dim I As Integer
        getCallText = ""
        ' A zero or negative start gives an empty string without reading sText.
        If iStart <= 0 Then Exit Function
        Dim skip As Boolean
        Dim sCh As String
        getCallText = ""
        skip = Mid(sText, iStart + 1, 1) = vbNullChar

        ' The loop ends after iLength characters or at the first NUL, whichever comes first;
        ' iStart is a ByVal copy, so advancing it leaves the caller's value alone.
        For I = 1 To iLength
            sCh = Mid(sText, iStart, 1)
            If sCh = vbNullChar Then Exit For
            getCallText = getCallText & sCh
            iStart = iStart + 1
            If skip Then iStart = iStart + 1
        Next
        Return Trim(getCallText)
    End Function

    ''' <summary>
    ''' Writes sText into mem from iOffset, one character per element, with a NUL after each
    ''' character when bWide is set. It then adds a NUL terminator, or two when wide. iOffset is
    ''' ByRef and ends just past the terminator, so successive calls lay strings end to end; the
    ''' function returns where this string began. Example: "12" at offset 0 fills 0..2 and leaves 3
    ''' when narrow, or fills 0..5 with '1', NUL, '2', NUL, NUL, NUL and leaves 6 when wide. Both
    ''' return 0.
    ''' </summary>
    Public Function AddNextData(ByVal bWide As Boolean, ByRef mem() As Char, ByRef iOffset As Integer, ByVal sText As String) As Integer
        On Error GoTo L0 : GoTo L1
' A write past the end of mem raises an error that goes to DealError; Resume Next then carries on
' at the next statement, so iOffset still advances.
L0:     DealError(Err.Description & " @ TapiDevice.AddNextData") : Resume Next
L1:

        Dim I As Integer
        ' This is captured before the loop moves iOffset, so the final iOffset less this value is
        ' the number of elements written.
        Dim result As Integer = iOffset

        For I = 1 To Len(sText)
            mem(iOffset) = Mid(sText, I, 1)
            iOffset = iOffset + 1
            If bWide Then
                mem(iOffset) = vbNullChar
                iOffset = iOffset + 1
            End If
        Next
        ' The terminator is written even for an empty sText, so an empty string takes one element,
        ' or two when wide.
        mem(iOffset) = vbNullChar
        iOffset = iOffset + 1
        If bWide Then
            mem(iOffset) = vbNullChar
            iOffset = iOffset + 1
        End If
        Return result
    End Function

End Module
