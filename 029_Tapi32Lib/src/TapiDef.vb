Imports System.Runtime.InteropServices

''' <summary>
''' What the TAPI functions of this library write for their caller: the TAPI 2 structures in the
''' layout the caller reads (the fixed part, then a buffer for the variable part, one byte per
''' character), the message codes and results, and the logging they share. The tapi.h constants
''' are in the shared TapiDef.vb of 017.
''' </summary>
''' <remarks>
''' The buffers are declared U1 in a Unicode layout: Mono copies the Char arrays of an Ansi layout
''' as UTF-8 text, which ends at the first NUL and so loses every string after it.
''' </remarks>
Partial Public Module TapiDef

    ''' <summary>The caller's callback (lineInitializeEx), or Nothing when it takes messages otherwise.</summary>
    Public gEventProc As [Delegate]
    ''' <summary>Calls gEventProc with the callback's own types: three UIntegers, then three UIntPtrs.</summary>
    Friend Sub InvokeEventProc(hDevice As Integer, iMessage As Integer, hInstance As Integer, iParam1 As Integer, iParam2 As Integer, iParam3 As Integer)
        ' Each value is widened to Long and masked to its low 32 bits before the unsigned
        ' conversion, so a negative Integer keeps its bit pattern instead of overflowing: -1
        ' becomes 4294967295 (&HFFFFFFFF), and as a UIntPtr it is zero-extended, not
        ' sign-extended. DynamicInvoke does not turn Integer into UInteger or UIntPtr, so the
        ' arguments must already have the delegate's parameter types. gEventProc must be set,
        ' because a call on Nothing throws.
        gEventProc.DynamicInvoke(CUInt(hDevice And &HFFFFFFFFL), CUInt(iMessage And &HFFFFFFFFL), CUInt(hInstance And &HFFFFFFFFL), CType(CULng(iParam1 And &HFFFFFFFFL), UIntPtr), CType(CULng(iParam2 And &HFFFFFFFFL), UIntPtr), CType(CULng(iParam3 And &HFFFFFFFFL), UIntPtr))
    End Sub
    ''' <summary>Numbers the messages queued for lineGetMessage.</summary>
    Public glmCounter As Integer
    ''' <summary>The log level (registry value Debug): DebugOutput writes levels up to it.</summary>
    Public gDebug As Integer
    ''' <summary>The call information states reported as changed; assigned where a change is known.</summary>
    Public LINECALLINFOSTATE_ALL As Integer = &HFFFFFF
    ''' <summary>
    ''' Key code 13 is the Return key, the same value as the carriage-return character.
    ''' </summary>
    Public Const vbKeyReturn As Integer = 13
    ''' <summary>
    ''' Sent through SendMessage with a CopyData as lParam. The receiving window gets a pointer to
    ''' that structure only while it handles the message.
    ''' </summary>
    Public Const WM_COPYDATA As Integer = &H4A

    ''' <summary>
    ''' Length is an IntPtr, so it is pointer-sized in both 32- and 64-bit processes. RtlMoveMemory
    ''' copies correctly even when the two ranges overlap.
    ''' </summary>
    Public Declare Sub CopyMemory Lib "kernel32" Alias "RtlMoveMemory" (Destination As IntPtr, Source As IntPtr, Length As IntPtr)
    ''' <summary>
    ''' Uses the ANSI entry point. ByRef passes the address of a marshalled copy of the CopyData,
    ''' and SendMessage returns only after the target window has processed the message.
    ''' </summary>
    Public Declare Function SendMessage Lib "user32" Alias "SendMessageA" (hWnd As IntPtr, wMsg As Integer, wParam As IntPtr, ByRef lParam As CopyData) As IntPtr

    ''' <summary>Logs sText, with the arguments put in its {0}, {1}..., when gDebug is iLevel or more.</summary>
    Public Sub DebugOutput(iLevel As Integer, sText As String, ParamArray args() As Object)
        ' Higher levels are more detailed. With gDebug = 1, level-1 calls are written but level-2
        ' ones such as "Reconnect failed" are not, and gDebug = 0 writes neither.
        If gDebug < iLevel Then Exit Sub
        ' With arguments, sText is a format string: DebugOutput(1, "Version: {0}, Special {1}",
        ' "2.0", "Oak") logs "Version: 2.0, Special Oak". With none, sText is passed on as it is.
        DiagnosticsOutput(IIf(args.Length = 0, sText, String.Format(sText, args)))
    End Sub

    ''' <summary>Logs the error that oErr holds (Err, or a text), with the routine it happened in.</summary>
    Public Sub HandleError(sRoutine As String, oErr As Object)
        ' For Err its Description is used, otherwise oErr itself becomes the text, so an
        ' "Overflow" error raised in Init is logged as "Overflow @ Tapi32.Init".
        DealError(IIf(TypeOf oErr Is ErrObject, oErr.Description, oErr) & " @ " & sRoutine)
    End Sub

    Public Enum TapiMessages
        ''' <summary>
        ''' The values are qualified with TapiDef because, inside the enum, the bare name would mean
        ''' the member itself, not the module constant of the same name.
        ''' </summary>
        LINE_CALLINFO = TapiDef.LINE_CALLINFO
        LINE_CALLSTATE = TapiDef.LINE_CALLSTATE
        LINE_LINEDEVSTATE = TapiDef.LINE_LINEDEVSTATE
        LINE_REPLY = TapiDef.LINE_REPLY
        LINE_CREATE = TapiDef.LINE_CREATE
        LINE_APPNEWCALL = TapiDef.LINE_APPNEWCALL
        LINE_NEWCALL = TapiDef.LINE_NEWCALL
    End Enum

    ''' <summary>Messages for the caller: LINE_CLOSE, and the library's own one for a lost server link.</summary>
    Public Enum LineMsg
        ''' <summary>
        ''' No qualifier is needed here: the member is named CLOSE, so LINE_CLOSE can only mean the
        ''' module constant.
        ''' </summary>
        CLOSE = LINE_CLOSE
        ''' <summary>
        ''' A message ID of 1000 tells the caller that the server link was lost, not that a line was
        ''' closed.
        ''' </summary>
        TAPISRVDROP = 1000
    End Enum

    ''' <summary>
    ''' In tapi.h the LINEERR_ failure codes have the high bit set, so as Integers they are
    ''' negative.
    ''' </summary>
    Public Enum lineErr
        LINEERR_NONE = TapiDef.LINEERR_NONE
        LINEERR_BADDEVICEID = TapiDef.LINEERR_BADDEVICEID
        LINEERR_INVALCALLHANDLE = TapiDef.LINEERR_INVALCALLHANDLE
        LINEERR_INVALLINEHANDLE = TapiDef.LINEERR_INVALLINEHANDLE
        LINEERR_NODEVICE = TapiDef.LINEERR_NODEVICE
        LINEERR_OPERATIONFAILED = TapiDef.LINEERR_OPERATIONFAILED
        LINEERR_STRUCTURETOOSMALL = TapiDef.LINEERR_STRUCTURETOOSMALL
    End Enum

    ''' <summary>
    ''' In tapi.h these are bit flags, so a privilege value may combine them with Or.
    ''' </summary>
    Public Enum LINECALLPRIVILEGE
        LINECALLPRIVILEGE_MONITOR = TapiDef.LINECALLPRIVILEGE_MONITOR
        LINECALLPRIVILEGE_OWNER = TapiDef.LINECALLPRIVILEGE_OWNER
    End Enum

    ''' <summary>COPYDATASTRUCT of WM_COPYDATA.</summary>
    <StructLayout(LayoutKind.Sequential)>
    Public Structure CopyData
        ''' <summary>
        ''' Sequential layout with pointer-sized fields makes the structure 12 bytes in a 32-bit
        ''' process and 24 in a 64-bit one. There, four padding bytes follow cbData so that lpData
        ''' stays 8-byte aligned.
        ''' </summary>
        Public dwData As IntPtr
        Public cbData As Integer
        Public lpData As IntPtr
    End Structure

    ''' <summary>A queued message, numbered by iCounter.</summary>
    Public Class LINEMESSAGE
        Public hDevice, dwMessageID, dwCallbackInstance, dwParam1, dwParam2, dwParam3, iCounter As Integer
    End Class

    ''' <summary>Fixed part 228 bytes (TAPI 2.0).</summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)>
    Public Structure LINEADDRESSCAPS
        ''' <summary>
        ''' The 57 Integers make up the 228-byte fixed part, so mem starts at byte 228, and an
        ''' offset field that points at mem(i) holds 228 + i.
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
        Public dwAddressFeatures, dwPredictiveAutoTransferStates, dwNumCallTreatments As Integer
        Public dwCallTreatmentListSize, dwCallTreatmentListOffset, dwDeviceClassesSize, dwDeviceClassesOffset As Integer
        Public dwMaxCallDataSize, dwCallFeatures2, dwMaxNoAnswerTimeout, dwConnectedModes, dwOfferingModes, dwAvailableMediaModes As Integer
        ''' <summary>
        ''' Each Char is marshalled as one byte, so mem adds 400 bytes and the whole structure is
        ''' 628. The array must have 400 elements when the structure is marshalled, because a
        ''' shorter one makes marshalling fail.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=400, ArraySubType:=UnmanagedType.U1)> Public mem() As Char
    End Structure

    ''' <summary>Fixed part 252 bytes (TAPI 2.0).</summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)>
    Public Structure LINEDEVCAPS
        ''' <summary>
        ''' The 63 Integers make up the 252-byte fixed part, so mem(0) lies at offset 252 and the
        ''' structure marshals to 652 bytes.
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
        Public dwMinDialPause, dwMinDialSpeed, dwMinDigitDuration, dwMinWaitForDialtone As Integer
        Public dwMaxDialPause, dwMaxDialSpeed, dwMaxDigitDuration, dwMaxWaitForDialtone As Integer
        Public dwDefaultDialPause, dwDefaultDialSpeed, dwDefaultDigitDuration, dwDefaultWaitForDialtone As Integer
        Public dwNumTerminals, dwTerminalCapsSize, dwTerminalCapsOffset As Integer
        Public dwTerminalTextEntrySize, dwTerminalTextSize, dwTerminalTextOffset As Integer
        Public dwDevSpecificSize, dwDevSpecificOffset, dwLineFeatures As Integer
        Public dwSettableDevStatus, dwDeviceClassesSize, dwDeviceClassesOffset As Integer
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=400, ArraySubType:=UnmanagedType.U1)> Public mem() As Char
    End Structure

    ''' <summary>Fixed part 64 bytes, then the first forward entry (LINEFORWARD of TAPI 3.1).</summary>
    <StructLayout(LayoutKind.Sequential)>
    Public Structure LINEADDRESSSTATUS
        ''' <summary>
        ''' No character buffer follows. There are 16 Integers (64 bytes) of status, then the eight
        ''' Integers of one forward entry, 96 bytes in all, so a dwForwardOffset of 64 with a
        ''' dwForwardSize of 32 points at that entry.
        ''' </summary>
        Public dwTotalSize, dwNeededSize, dwUsedSize, dwNumInUse As Integer
        Public dwNumActiveCalls, dwNumOnHoldCalls, dwNumOnHoldPendCalls, dwAddressFeatures As Integer
        Public dwNumRingsNoAnswer, dwForwardNumEntries, dwForwardSize, dwForwardOffset As Integer
        Public dwTerminalModesSize, dwTerminalModesOffset, dwDevSpecificSize, dwDevSpecificOffset As Integer
        Public dwForwardMode, dwCallerAddressSize, dwCallerAddressOffset, dwDestCountryCode As Integer
        Public dwDestAddressSize, dwDestAddressOffset, dwCallerAddressType, dwDestAddressType As Integer
    End Structure

    ''' <summary>56 bytes.</summary>
    <StructLayout(LayoutKind.Sequential)>
    Public Structure LINEAGENTSTATUS
        ''' <summary>
        ''' Fourteen Integers and no variable part, so the group list and activity text have no room
        ''' inside these 56 bytes.
        ''' </summary>
        Public dwTotalSize, dwNeededSize, dwUsedSize, dwNumEntries, dwGroupListSize, dwGroupListOffset As Integer
        Public dwState, dwNextState, dwActivityID, dwActivitySize, dwActivityOffset As Integer
        Public dwAgentFeatures, dwValidStates, dwValidNextStates As Integer
    End Structure

    ''' <summary>Fixed part 344 bytes (TAPI 3.0).</summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)>
    Public Structure LINECALLINFO
        ''' <summary>
        ''' The 86 Integers make up the 344-byte fixed part, so mem(i) lies at offset 344 + i.
        ''' </summary>
        Public dwTotalSize, dwNeededSize, dwUsedSize, HLine, dwLineDeviceID, dwAddressID As Integer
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
        Public dwSendingFlowspecSize, dwSendingFlowspecOffset, dwReceivingFlowspecSize, dwReceivingFlowspecOffset As Integer
        Public dwCallerIDAddressType, dwCalledIDAddressType, dwConnectedIDAddressType As Integer
        Public dwRedirectionIDAddressType, dwRedirectingIDAddressType As Integer
        ''' <summary>
        ''' The 601 bytes bring the size to 945, which sequential layout pads to a multiple of four,
        ''' so the marshalled structure is 948 bytes.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=601, ArraySubType:=UnmanagedType.U1)> Public mem() As Char
    End Structure

    ''' <summary>36 bytes (TAPI 1.4).</summary>
    <StructLayout(LayoutKind.Sequential)>
    Public Structure LINECALLSTATUS
        ''' <summary>
        ''' Nine Integers with nothing after them, so the 36 bytes hold only the fixed part.
        ''' </summary>
        Public dwTotalSize, dwNeededSize, dwUsedSize, dwCallState, dwCallStateMode As Integer
        Public dwCallPrivilege, dwCallFeatures, dwDevSpecificSize, dwDevSpecificOffset As Integer
    End Structure

    ''' <summary>The list of 24 bytes and its one country entry of 44.</summary>
    <StructLayout(LayoutKind.Sequential)>
    Public Structure LINECOUNTRYLIST
        ''' <summary>
        ''' These six Integers are the 24-byte list header, so the one country entry sits at offset
        ''' 24 with a size of 44.
        ''' </summary>
        Public dwTotalSize, dwNeededSize, dwUsedSize, dwNumCountries, dwCountryListSize, dwCountryListOffset As Integer
        Public dwCountryID, dwCountryCode, dwNextCountryID, dwCountryNameSize, dwCountryNameOffset As Integer
        Public dwSameAreaRuleSize, dwSameAreaRuleOffset, dwLongDistanceRuleSize, dwLongDistanceRuleOffset As Integer
        Public dwInternationalRuleSize, dwInternationalRuleOffset As Integer
    End Structure

    ''' <summary>Fixed part 88 bytes (TAPI 2.0).</summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)>
    Public Structure LINEDEVSTATUS
        ''' <summary>
        ''' The 22 Integers make up the 88-byte fixed part, so Mem begins at offset 88 and the whole
        ''' structure is 488 bytes.
        ''' </summary>
        Public dwTotalSize, dwNeededSize, dwUsedSize, dwNumOpens, dwOpenMediaModes As Integer
        Public dwNumActiveCalls, dwNumOnHoldCalls, dwNumOnHoldPendCalls, dwLineFeatures As Integer
        Public dwNumCallCompletions, dwRingMode, dwSignalLevel, dwBatteryLevel, dwRoamMode As Integer
        Public dwDevStatusFlags, dwTerminalModesSize, dwTerminalModesOffset, dwDevSpecificSize, dwDevSpecificOffset As Integer
        Public dwAvailableMediaModes, dwAppInfoSize, dwAppInfoOffset As Integer
        ''' <summary>
        ''' Named Mem, which is the same identifier as mem in the other structures because Visual
        ''' Basic ignores case.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=400, ArraySubType:=UnmanagedType.U1)> Public Mem() As Char
    End Structure

    ''' <summary>
    ''' Seven Integers, 28 bytes: a 24-byte header and room for exactly one call handle at offset
    ''' 24.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)>
    Public Structure LINECALLLIST
        ''' <summary>
        ''' dwCall1 is the list's single entry, so a dwCallsOffset of 24 and a dwCallsSize of 4
        ''' point at it.
        ''' </summary>
        Public dwTotalSize, dwNeededSize, dwUsedSize, dwCallsNumEntries, dwCallsSize, dwCallsOffset, dwCall1 As Integer
    End Structure

    ''' <summary>The caps of 44 bytes, its one location entry of 68, then the strings.</summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)>
    Public Structure LINETRANSLATECAPS
        ''' <summary>
        ''' Six Integers of list header and five of caps make the 44-byte head. The location entry
        ''' follows at offset 44, 17 Integers long, ending at byte 112.
        ''' </summary>
        Public dwTotalSize, dwNeededSize, dwUsedSize, dwNumLocations, dwLocationListSize, dwLocationListOffset As Integer
        Public dwCurrentLocationID, dwNumCards, dwCardListSize, dwCardListOffset, dwCurrentPreferredCardID As Integer
        Public dwPermanentLocationID, dwLocationNameSize, dwLocationNameOffset, dwCountryCode As Integer
        Public dwCityCodeSize, dwCityCodeOffset, dwPreferredCardID, dwLocalAccessCodeSize, dwLocalAccessCodeOffset As Integer
        Public dwLongDistanceAccessCodeSize, dwLongDistanceAccessCodeOffset, dwTollPrefixListSize, dwTollPrefixListOffset As Integer
        Public dwCountryID, dwOptions, dwCancelCallWaitingSize, dwCancelCallWaitingOffset As Integer
        ''' <summary>
        ''' Strings start at offset 112, right after the location entry, so mem(i) lies at 112 + i.
        ''' With 200 bytes of mem the structure is 312 bytes.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=200, ArraySubType:=UnmanagedType.U1)> Public mem() As Char
    End Structure

    ''' <summary>The list of 24 bytes, its one provider entry of 12, then the file name.</summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)>
    Public Structure LINEPROVIDERLIST
        ''' <summary>
        ''' The 24-byte header and the 12-byte provider entry come to 36 bytes, so the entry sits at
        ''' offset 24 and the file name begins at offset 36, in mem(0).
        ''' </summary>
        Public dwTotalSize, dwNeededSize, dwUsedSize, dwNumProviders, dwProviderListSize, dwProviderListOffset As Integer
        Public dwPermanentProviderId1, dwPermanentFilenameSize1, dwPermanentFilenameOffset1 As Integer
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=400, ArraySubType:=UnmanagedType.U1)> Public mem() As Char
    End Structure

    ''' <summary>Fixed part 40 bytes.</summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)>
    Public Structure LINETRANSLATEOUTPUT
        ''' <summary>
        ''' Ten Integers, 40 bytes, so a dialable string at mem(i) has offset 40 + i and the whole
        ''' structure is 440 bytes.
        ''' </summary>
        Public dwTotalSize, dwNeededSize, dwUsedSize As Integer
        Public dwDialableStringSize, dwDialableStringOffset, dwDisplayableStringSize, dwDisplayableStringOffset As Integer
        Public dwCurrentCountry, dwDestCountry, dwTranslateResults As Integer
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=400, ArraySubType:=UnmanagedType.U1)> Public mem() As Char
    End Structure

    ''' <summary>A forward list of one entry as the caller passes it: 32 bytes, then its addresses.</summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)>
    Public Structure LINEFORWARDLIST2
        ''' <summary>
        ''' Only dwTotalSize and dwNumEntries come before the single entry, which starts at byte 8
        ''' and runs to byte 32.
        ''' </summary>
        Public dwTotalSize, dwNumEntries As Integer
        Public dwForwardMode, dwCallerAddressSize, dwCallerAddressOffset, dwDestCountryCode As Integer
        Public dwDestAddressSize, dwDestAddressOffset As Integer
        ''' <summary>
        ''' The addresses follow the 32 bytes. Offsets count from the start of the list, so a caller
        ''' offset of 40 means mem(8).
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=400, ArraySubType:=UnmanagedType.U1)> Public mem() As Char
    End Structure

End Module
