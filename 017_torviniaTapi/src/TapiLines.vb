Imports System.Runtime.InteropServices

''' <summary>
''' The tapi32.dll line functions that the driver calls, and the two structures only they take.
''' Handles are 32-bit values, as in the 32-bit tapi32.dll.
''' </summary>
Partial Public Module TapiDef

    ''' <summary>
    ''' Six 32-bit fields in TAPI's order, 24 bytes. lineGetMessage fills it, and the meaning of
    ''' dwParam1 to dwParam3 depends on dwMessageID.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)>
    Public Structure LINEMESSAGE
        Public hDevice, dwMessageID, dwCallbackInstance, dwParam1, dwParam2, dwParam3 As Integer
    End Structure

    ''' <summary>
    ''' A delegate passed to lineInitializeEx2 must stay referenced from managed code for as long as
    ''' TAPI may call it, or the garbage collector can free the pointer that TAPI holds.
    ''' </summary>
    Public Delegate Sub LineCallback_Delegate(hDevice As Integer, dwMessage As Integer, dwInstance As Integer, dwParam1 As Integer, dwParam2 As Integer, dwParam3 As Integer)

    ''' <summary>
    ''' The callback is a raw pointer here, so IntPtr.Zero can be given with the event or
    ''' hidden-window option. lpdwAPIVersion goes in as the highest version asked for and comes back
    ''' as the negotiated one.
    ''' </summary>
    Declare Function lineInitializeEx Lib "tapi32.dll" (ByRef lphLineApp As Integer, hInstance As Integer, lpfnCallback As IntPtr, lpszFriendlyAppName As String, ByRef lpdwNumDevs As Integer, ByRef lpdwAPIVersion As Integer, ByRef lpLineInitializeExParams As LINEINITIALIZEEXPARAMS) As Integer
    ''' <summary>lineInitializeEx with a callback, for messages that arrive through it.</summary>
    Declare Function lineInitializeEx2 Lib "tapi32.dll" Alias "lineInitializeEx" (ByRef lphLineApp As Integer, hInstance As Integer, lpfnCallback As LineCallback_Delegate, lpszFriendlyAppName As String, ByRef lpdwNumDevs As Integer, ByRef lpdwAPIVersion As Integer, ByRef lpLineInitializeExParams As LINEINITIALIZEEXPARAMS) As Integer
    ''' <summary>
    ''' Ends the session that lineInitializeEx began, and line handles opened under it become
    ''' invalid.
    ''' </summary>
    Declare Function lineShutdown Lib "tapi32.dll" (hLineApp As Integer) As Integer
    ''' <summary>
    ''' With the event option, each call takes one queued message once WaitForSingleObject signals.
    ''' dwTimeout is in milliseconds.
    ''' </summary>
    Declare Function lineGetMessage Lib "tapi32.dll" (hLineApp As Integer, ByRef lpMessage As LINEMESSAGE, dwTimeout As Integer) As Integer
    ''' <summary>
    ''' TAPI writes no further than the structure's dwTotalSize, which the caller sets first;
    ''' dwNeededSize then reports how much a complete answer takes.
    ''' </summary>
    Declare Function lineGetAddressCaps Lib "tapi32.dll" (hLineApp As Integer, dwDeviceID As Integer, dwAddressID As Integer, dwAPIVersion As Integer, dwExtVersion As Integer, ByRef lpAddressCaps As LINEADDRESSCAPS) As Integer
    Declare Function lineGetDevCaps Lib "tapi32.dll" (hLineApp As Integer, dwDeviceID As Integer, dwAPIVersion As Integer, dwExtVersion As Integer, ByRef lpLineDevCaps As LINEDEVCAPS) As Integer
    Declare Function lineConfigDialog Lib "tapi32.dll" (dwDeviceID As Integer, hwndOwner As Integer, lpszDeviceClass As String) As Integer
    ''' <summary>
    ''' lphLine receives the line handle. dwCallbackInstance comes back in each LINEMESSAGE for this
    ''' line, and IntPtr.Zero can be passed for lpCallParams.
    ''' </summary>
    Declare Function lineOpen Lib "tapi32.dll" (hLineApp As Integer, dwDeviceID As Integer, ByRef lphLine As Integer, dwAPIVersion As Integer, dwExtVersion As Integer, dwCallbackInstance As Integer, dwPrivileges As Integer, dwMediaModes As Integer, lpCallParams As IntPtr) As Integer
    Declare Function lineClose Lib "tapi32.dll" (hLine As Integer) As Integer
    ''' <summary>
    ''' The two masks take LINEDEVSTATE and LINEADDRESSSTATE bits that choose which changes are
    ''' reported as messages.
    ''' </summary>
    Declare Function lineSetStatusMessages Lib "tapi32.dll" (hLine As Integer, dwLineStates As Integer, dwAddressStates As Integer) As Integer
    Declare Function lineGetAddressStatus Lib "tapi32.dll" (hLine As Integer, dwAddressID As Integer, ByRef lpAddressStatus As LINEADDRESSSTATUS) As Integer
    Declare Function lineGetLineDevStatus Lib "tapi32.dll" (hLine As Integer, ByRef lpLineDevStatus As LINEDEVSTATUS) As Integer
    Declare Function lineForward Lib "tapi32.dll" (hLine As Integer, bAllAddresses As Integer, dwAddressID As Integer, ByRef lpForwardList As LINEFORWARDLIST, dwNumRingsNoAnswer As Integer, ByRef lphConsultCall As Integer, lpCallParams As IntPtr) As Integer
    ''' <summary>
    ''' The call is asynchronous, and the handle in lphCall becomes usable only once LINE_REPLY
    ''' reports success for the returned request id.
    ''' </summary>
    Declare Function lineMakeCall Lib "tapi32.dll" (hLine As Integer, ByRef lphCall As Integer, lpszDestAddress As String, dwCountryCode As Integer, lpCallParams As IntPtr) As Integer
    ''' <summary>
    ''' IntPtr.Zero with a dwSize of 0 sends no user-user information.
    ''' </summary>
    Declare Function lineAnswer Lib "tapi32.dll" (hCall As Integer, lpsUserUserInfo As IntPtr, dwSize As Integer) As Integer
    Declare Function lineDrop Lib "tapi32.dll" (hCall As Integer, lpsUserUserInfo As IntPtr, dwSize As Integer) As Integer
    Declare Function lineHold Lib "tapi32.dll" (hCall As Integer) As Integer
    Declare Function lineUnhold Lib "tapi32.dll" (hCall As Integer) As Integer
    Declare Function lineSetupTransfer Lib "tapi32.dll" (hCall As Integer, ByRef lphConsultCall As Integer, lpCallParams As IntPtr) As Integer
    ''' <summary>
    ''' Passing LINETRANSFERMODE_CONFERENCE joins the calls instead of transferring them, and
    ''' lphConfCall then receives the conference call's handle.
    ''' </summary>
    Declare Function lineCompleteTransfer Lib "tapi32.dll" (hCall As Integer, hConsultCall As Integer, ByRef lphConfCall As Integer, dwTransferMode As Integer) As Integer
    Declare Function lineBlindTransfer Lib "tapi32.dll" (hCall As Integer, lpszDestAddress As String, dwCountryCode As Integer) As Integer
    Declare Function lineRedirect Lib "tapi32.dll" (hCall As Integer, lpszDestAddress As String, dwCountryCode As Integer) As Integer
    Declare Function lineDial Lib "tapi32.dll" (hCall As Integer, lpszDestAddress As String, dwCountryCode As Integer) As Integer
    Declare Function lineGenerateDigits Lib "tapi32.dll" (hCall As Integer, dwDigitMode As Integer, lpszDigits As String, dwDuration As Integer) As Integer
    Declare Function lineSetCallPrivilege Lib "tapi32.dll" (hCall As Integer, dwCallPrivilege As Integer) As Integer
    ''' <summary>
    ''' Declare with no charset marshals lpCallData as an ANSI string, and dwSize counts its bytes.
    ''' </summary>
    Declare Function lineSetCallData Lib "tapi32.dll" (hCall As Integer, lpCallData As String, dwSize As Integer) As Integer
    Declare Function lineGetCallInfo Lib "tapi32.dll" (hCall As Integer, ByRef lpCallInfo As LINECALLINFO) As Integer
    Declare Function lineGetCallStatus Lib "tapi32.dll" (hCall As Integer, ByRef lpCallStatus As LINECALLSTATUS) As Integer
    ''' <summary>
    ''' Releases the application's handle to the call, and later uses of that handle fail with
    ''' LINEERR_INVALCALLHANDLE.
    ''' </summary>
    Declare Function lineDeallocateCall Lib "tapi32.dll" (hCall As Integer) As Integer
    ''' <summary>Waits on the event handle of lineInitializeEx; -1 (WAIT_FAILED) ends the wait loop.</summary>
    Declare Function WaitForSingleObject Lib "kernel32" (hHandle As Integer, dwMilliseconds As Integer) As Integer

End Module
