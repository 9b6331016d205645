Imports System.Runtime.InteropServices
Imports UCClient.Interfaces

''' <summary>
''' The TAPI service provider interface as a driver that loads a vendor provider in-process uses it:
''' the library loader, the TSPI_* entry points bound from the loaded provider, and the call-id
''' bookkeeping. This one file is compiled into 030, 032, 034, 006 and 007. Handles are 32-bit
''' values, as in a 32-bit provider.
''' </summary>
Partial Public Module TapiCommon

    ''' <summary>
    ''' Declared without a CharSet, so the name is marshalled as ANSI and the runtime binds the ANSI
    ''' export LoadLibraryA; an IntPtr.Zero result means the library did not load.
    ''' </summary>
    <DllImport("kernel32.dll")> Public Function LoadLibrary(dllname As String) As IntPtr
    End Function
    ''' <summary>
    ''' The entry-point name is passed as ANSI text, which is the only form GetProcAddress takes;
    ''' IntPtr.Zero means the provider does not export that name, so the matching TSPI_ delegate
    ''' field has nothing to bind to.
    ''' </summary>
    <DllImport("kernel32.dll")> Public Function GetProcAddress(hModule As IntPtr, procname As String) As IntPtr
    End Function
    ''' <summary>
    ''' After this returns True, every delegate bound to an address inside the freed module points
    ''' at unloaded code and must not be invoked again.
    ''' </summary>
    <DllImport("kernel32.dll")> Public Function FreeLibrary(hModule As IntPtr) As Boolean
    End Function

    ''' <summary>The trunk access code (config TrunkAccess), set on Connect.</summary>
    Public m_Trunk As String = ""

    ''' <summary>
    ''' The provider's handle of each call the driver made, at slot id - 10000: a call the driver
    ''' makes takes an id from GetNewCallId as its own handle, and the provider reports the call
    ''' under that id. Only touched under iCallIds_Sync.
    ''' </summary>
    Public iCallIds(999) As Integer
    ''' <summary>
    ''' GetNewCallId and GetCallHandle both lock on this object; GetCallHandle also runs from
    ''' LineEvent on the provider's callback thread, so iCallIds is read and written from more than
    ''' one thread.
    ''' </summary>
    Public iCallIds_Sync As New Object
    ''' <summary>
    ''' Starts at 0 and is advanced before use, so the first id handed out is 10001; slot 0 (id
    ''' 10000) is reached only when the counter wraps.
    ''' </summary>
    Private m_NextCallId As Integer = 0

    ''' <summary>
    ''' Returns the next call id, 10000 to 10999 in turn, and clears its slot. A value below 10000
    ''' would mean that no id was handed out.
    ''' </summary>
    Public Function GetNewCallId() As Integer
        SyncLock iCallIds_Sync
            ' UBound + 1 is 1000, so the slot wraps: after slot 999 (id 10999), (999 + 1) Mod 1000
            ' = 0 gives id 10000, and a slot is reused after every 1000 new ids.
            m_NextCallId = (m_NextCallId + 1) Mod (UBound(iCallIds) + 1)
            ' Clearing drops any handle left by the call that held this slot 1000 ids earlier;
            ' until the provider's handle is stored here, GetCallHandle returns the id itself.
            iCallIds(m_NextCallId) = 0
            Return 10000 + m_NextCallId
        End SyncLock
    End Function

    ''' <summary>
    ''' Turns a call handle from a provider message into the provider's own handle: an id from
    ''' GetNewCallId becomes the handle stored in its slot, any other value is the provider's handle.
    ''' </summary>
    Public Function GetCallHandle(htCall As Integer) As Integer
        SyncLock iCallIds_Sync
            ' Example: htCall 10005 with slot 5 holding &H1234 returns &H1234; 9999, 11000 (slot
            ' 1000 is past UBound 999) and an id whose slot is still 0 all fall through unchanged.
            If htCall >= 10000 AndAlso htCall - 10000 <= UBound(iCallIds) AndAlso iCallIds(htCall - 10000) <> 0 Then
                Return iCallIds(htCall - 10000)
            End If
        End SyncLock
        ' Reached outside the lock for every value the mapping did not claim.
        Return htCall
    End Function

    ''' <summary>
    ''' The provider's completion callback for asynchronous requests. The drivers read a request's
    ''' outcome from the call states that follow, so only a failure is logged.
    ''' </summary>
    Public Sub AsyncCompletion(dwRequestID As Integer, lResult As Integer)
        ' A zero result is success and is not logged; Hex of a negative Integer gives its
        ' eight-digit two's-complement form, so -1 logs as FFFFFFFF.
        If lResult <> 0 Then DiagnosticsOutput("AsyncCompletion", dwRequestID, Hex(lResult))
    End Sub

    ''' <summary>
    ''' Overwrites each occurrence of the ASCII text sFind in the buffer with sReplace, which has the
    ''' same length.
    ''' </summary>
    Public Sub ReplaceBytes(baBuffer() As Byte, sFind As String, sReplace As String)
        ' Characters outside ASCII become "?" bytes, so such a sFind can only match buffer bytes
        ' that are literally "?".
        Dim bFind() As Byte = System.Text.Encoding.ASCII.GetBytes(sFind)
        Dim bReplace() As Byte = System.Text.Encoding.ASCII.GetBytes(sReplace)
        ' When sFind is longer than the buffer the upper bound is below 0 and nothing is scanned.
        For I As Integer = 0 To baBuffer.Length - bFind.Length
            Dim J As Integer = 0
            While J < bFind.Length AndAlso baBuffer(I + J) = bFind(J)
                J += 1
            End While
            ' An empty sFind matches everywhere but copies zero bytes; a shorter sReplace
            ' overwrites only its own length, and a longer one is cut to the match length so the
            ' buffer is never overrun. Scanning resumes at I + 1 over the already replaced bytes:
            ' "ABAB" with "AB"→"XY" gives "XYXY".
            If J = bFind.Length Then Array.Copy(bReplace, 0, baBuffer, I, Math.Min(bReplace.Length, bFind.Length))
        Next
    End Sub

    ''' <summary>
    ''' Module handle of the loaded provider, the value GetProcAddress and FreeLibrary take.
    ''' </summary>
    Public TSPI_Module As IntPtr
    ''' <summary>
    ''' Each of these fields stays Nothing until it is bound; invoking one that is still Nothing
    ''' throws NullReferenceException.
    ''' </summary>
    Public TSPI_lineAnswer As TSPI_lineAnswer_Delegate
    Public TSPI_lineBlindTransfer As TSPI_lineBlindTransfer_Delegate
    Public TSPI_lineClose As TSPI_lineClose_Delegate
    Public TSPI_lineCloseCall As TSPI_lineCloseCall_Delegate
    Public TSPI_lineCompleteCall As TSPI_lineCompleteCall_Delegate
    Public TSPI_lineCompleteTransfer As TSPI_lineCompleteTransfer_Delegate
    Public TSPI_lineDevSpecific As TSPI_lineDevSpecific_Delegate
    Public TSPI_lineDial As TSPI_lineDial_Delegate
    Public TSPI_lineDrop As TSPI_lineDrop_Delegate
    Public TSPI_lineForward As TSPI_lineForward_Delegate
    Public TSPI_lineForwardCancel As TSPI_lineForwardCancel_Delegate
    Public TSPI_lineGenerateDigits As TSPI_lineGenerateDigits_Delegate
    Public TSPI_lineGetAddressCaps As TSPI_lineGetAddressCaps_Delegate
    Public TSPI_lineGetAddressStatus As TSPI_lineGetAddressStatus_Delegate
    Public TSPI_lineGetCallInfo As TSPI_lineGetCallInfo_Delegate
    Public TSPI_lineGetCallStatus As TSPI_lineGetCallStatus_Delegate
    Public TSPI_lineGetDevCaps As TSPI_lineGetDevCaps_Delegate
    Public TSPI_lineGetLineDevStatus As TSPI_lineGetLineDevStatus_Delegate
    Public TSPI_lineGetNewCalls As TSPI_lineGetNewCalls_Delegate
    Public TSPI_lineHold As TSPI_lineHold_Delegate
    Public TSPI_lineMakeCall As TSPI_lineMakeCall_Delegate
    Public TSPI_lineMakeCallOptions As TSPI_lineMakeCallOptions_Delegate
    Public TSPI_lineNegotiateTSPIVersion As TSPI_lineNegotiateTSPIVersion_Delegate
    Public TSPI_lineOpen As TSPI_lineOpen_Delegate
    Public TSPI_linePark As TSPI_linePark_Delegate
    Public TSPI_lineRedirect As TSPI_lineRedirect_Delegate
    Public TSPI_lineSetCalldata As TSPI_lineSetCallData_Delegate
    Public TSPI_lineSetStatusMessages As TSPI_lineSetStatusMessages_Delegate
    Public TSPI_lineSetupConference As TSPI_lineSetupConference_Delegate
    Public TSPI_lineSetupTransfer As TSPI_lineSetupTransfer_Delegate
    Public TSPI_lineUnhold As TSPI_lineUnhold_Delegate
    Public TSPI_lineUnpark As TSPI_lineUnpark_Delegate
    Public TSPI_providerCreateLineDevice As TSPI_providerCreateLineDevice_Delegate
    Public TSPI_providerEnumDevices As TSPI_providerEnumDevices_Delegate
    Public TSPI_providerInit As TSPI_providerInit_Delegate
    Public TSPI_providerShutdown As TSPI_providerShutdown_Delegate

    ''' <summary>
    ''' These delegates carry no UnmanagedFunctionPointer attribute, so they use the platform
    ''' default convention, which on 32-bit Windows is stdcall. A String without MarshalAs, like the
    ''' user-user info here, is marshalled as ANSI, and dwSize should give its byte count.
    ''' </summary>
    Public Delegate Function TSPI_lineAnswer_Delegate(dwRequestID As Integer, hdCall As Integer, lpsUserUserInfo As String, dwSize As Integer) As Integer
    Public Delegate Function TSPI_lineBlindTransfer_Delegate(dwRequestID As Integer, hdCall As Integer, <MarshalAs(UnmanagedType.LPWStr)> lpszDestAddress As String, dwCountryCode As Integer) As Integer
    Public Delegate Function TSPI_lineClose_Delegate(hdLine As Integer) As Integer
    Public Delegate Function TSPI_lineCloseCall_Delegate(hdCall As Integer) As Integer
    ''' <summary>
    ''' A ByRef Integer is passed as a pointer to a 32-bit value that the provider fills in before
    ''' returning.
    ''' </summary>
    Public Delegate Function TSPI_lineCompleteCall_Delegate(dwRequestID As Integer, hdCall As Integer, ByRef lpdwCompletionID As Integer, dwCompletionMode As Integer, dwMessageID As Integer) As Integer
    Public Delegate Function TSPI_lineCompleteTransfer_Delegate(dwRequestID As Integer, hdCall As Integer, hdConsultCall As Integer, htConfCall As Integer, ByRef lphdConfCall As Integer, dwTransferMode As Integer) As Integer
    ''' <summary>
    ''' A Byte array is passed as a pointer to its first element, so dwSize must not exceed the
    ''' array's length.
    ''' </summary>
    Public Delegate Function TSPI_lineDevSpecific_Delegate(dwRequestID As Integer, hdLine As Integer, dwAddressID As Integer, hdCall As Integer, lpParams As Byte(), dwSize As Integer) As Integer
    Public Delegate Function TSPI_lineDial_Delegate(dwRequestID As Integer, hdCall As Integer, <MarshalAs(UnmanagedType.LPWStr)> lpszDestAddress As String, dwCountryCode As Integer) As Integer
    Public Delegate Function TSPI_lineDrop_Delegate(dwRequestID As Integer, hdCall As Integer, lpsUserUserInfo As String, dwSize As Integer) As Integer
    ''' <summary>
    ''' The ByRef structure is passed as a pointer to a marshalled copy.
    ''' </summary>
    Public Delegate Function TSPI_lineForward_Delegate(dwRequestID As Integer, hdLine As Integer, bAllAddresses As Integer, dwAddressID As Integer, ByRef lpForwardList As LINEFORWARDLIST, dwNumRingsNoAnswer As Integer, htConsultCall As Integer, ByRef lphdConsultCall As Integer, lpCallParams As IntPtr) As Integer
    ''' <summary>TSPI_lineForward with no forward list, which cancels forwarding.</summary>
    Public Delegate Function TSPI_lineForwardCancel_Delegate(dwRequestID As Integer, hdLine As Integer, bAllAddresses As Integer, dwAddressID As Integer, lpForwardList As IntPtr, dwNumRingsNoAnswer As Integer, htConsultCall As Integer, ByRef lphdConsultCall As Integer, lpCallParams As IntPtr) As Integer
    ''' <summary>
    ''' Unlike most entry points here, this one takes no dwRequestID, so its outcome is only the
    ''' returned value and never reaches AsyncCompletion.
    ''' </summary>
    Public Delegate Function TSPI_lineGenerateDigits_Delegate(hdCall As Integer, dwEndToEndID As Integer, dwDigitMode As Integer, <MarshalAs(UnmanagedType.LPWStr)> lpszDigits As String, dwDuration As Integer) As Integer
    Public Delegate Function TSPI_lineGetAddressCaps_Delegate(dwDeviceID As Integer, dwAddressID As Integer, dwTSPIVersion As Integer, dwExtVersion As Integer, ByRef lpAddressCaps As LINEADDRESSCAPS) As Integer
    Public Delegate Function TSPI_lineGetAddressStatus_Delegate(hdLine As Integer, dwAddressID As Integer, ByRef lpAddressStatus As LINEADDRESSSTATUS) As Integer
    Public Delegate Function TSPI_lineGetCallInfo_Delegate(hdCall As Integer, ByRef lpCallInfo As LINECALLINFO) As Integer
    Public Delegate Function TSPI_lineGetCallStatus_Delegate(hdCall As Integer, ByRef lpCallStatus As LINECALLSTATUS) As Integer
    Public Delegate Function TSPI_lineGetDevCaps_Delegate(dwDeviceID As Integer, dwTSPIVersion As Integer, dwExtVersion As Integer, ByRef lpLineDevCaps As LINEDEVCAPS) As Integer
    Public Delegate Function TSPI_lineGetLineDevStatus_Delegate(hdLine As Integer, ByRef lpLineDevStatus As LINEDEVSTATUS) As Integer
    Public Delegate Function TSPI_lineGetNewCalls_Delegate(hdLine As Integer, dwAddressID As Integer, dwSelect As Integer, ByRef lpCallList As LINECALLLIST) As Integer
    Public Delegate Function TSPI_lineHold_Delegate(dwRequestID As Integer, hdCall As Integer) As Integer
    ''' <summary>
    ''' Pass IntPtr.Zero for no call parameters. The handle written to lphdCall is the provider's
    ''' own, which is the value that belongs in iCallIds at the id's slot.
    ''' </summary>
    Public Delegate Function TSPI_lineMakeCall_Delegate(dwRequestID As Integer, hdLine As Integer, htCall As Integer, ByRef lphdCall As Integer, <MarshalAs(UnmanagedType.LPWStr)> lpszDestAddress As String, dwCountryCode As Integer, lpCallParams As IntPtr) As Integer
    ''' <summary>TSPI_lineMakeCall with call parameters.</summary>
    Public Delegate Function TSPI_lineMakeCallOptions_Delegate(dwRequestID As Integer, hdLine As Integer, htCall As Integer, ByRef lphdCall As Integer, <MarshalAs(UnmanagedType.LPWStr)> lpszDestAddress As String, dwCountryCode As Integer, ByRef lpCallParams As LINECALLPARAMS) As Integer
    Public Delegate Function TSPI_lineNegotiateTSPIVersion_Delegate(dwDeviceID As Integer, dwLowVersion As Integer, dwHighVersion As Integer, ByRef lpdwTSPIVersion As Integer) As Integer
    ''' <summary>
    ''' The delegate passed as lpfnEventProc must stay referenced from managed code while the line
    ''' is open; once it is collected, the provider's next callback goes to a freed thunk.
    ''' </summary>
    Public Delegate Function TSPI_lineOpen_Delegate(dwDeviceID As Integer, htLine As Integer, ByRef lphdLine As Integer, dwTSPIVersion As Integer, lpfnEventProc As LineEvent_Delegate) As Integer
    Public Delegate Function TSPI_linePark_Delegate(dwRequestID As Integer, hdCall As Integer, dwParkMode As Integer, <MarshalAs(UnmanagedType.LPWStr)> lpszDirAddress As String, <MarshalAs(UnmanagedType.LPWStr)> lpNonDirAddress As String) As Integer
    Public Delegate Function TSPI_lineRedirect_Delegate(dwRequestID As Integer, hdCall As Integer, <MarshalAs(UnmanagedType.LPWStr)> lpszDestAddress As String, dwCountryCode As Integer) As Integer
    Public Delegate Function TSPI_lineSetCallData_Delegate(dwRequestID As Integer, hdCall As Integer, lpCallData As Byte(), dwSize As Integer) As Integer
    Public Delegate Function TSPI_lineSetStatusMessages_Delegate(hdLine As Integer, dwLineStates As Integer, dwAddressStates As Integer) As Integer
    Public Delegate Function TSPI_lineSetupConference_Delegate(dwRequestID As Integer, hdCall As Integer, hdLine As Integer, htConfCall As Integer, ByRef lphdConfCall As Integer, htConsultCall As Integer, ByRef lphdConsultCall As Integer, dwNumParties As Integer, lpCallParams As IntPtr) As Integer
    Public Delegate Function TSPI_lineSetupTransfer_Delegate(dwRequestID As Integer, hdCall As Integer, htConsultCall As Integer, ByRef lphdConsultCall As Integer, lpCallParams As IntPtr) As Integer
    Public Delegate Function TSPI_lineUnhold_Delegate(dwRequestID As Integer, hdCall As Integer) As Integer
    ''' <summary>
    ''' lphdCall receives the provider's handle of the call taken from the park address.
    ''' </summary>
    Public Delegate Function TSPI_lineUnpark_Delegate(dwRequestID As Integer, hdLine As Integer, dwAddressID As Integer, htCall As Integer, ByRef lphdCall As Integer, <MarshalAs(UnmanagedType.LPWStr)> lpszDestAddress As String) As Integer
    Public Delegate Function TSPI_providerCreateLineDevice_Delegate(dwTempID As Integer, dwDeviceID As Integer) As Integer
    ''' <summary>
    ''' Both callbacks are handed to native code and follow the same rule of staying referenced as
    ''' long as the provider may call them.
    ''' </summary>
    Public Delegate Function TSPI_providerEnumDevices_Delegate(dwPermanentProviderID As Integer, ByRef lpdwNumLines As Integer, ByRef lpdwNumPhones As Integer, hProvider As Integer, lpfnLineCreateProc As LineEvent_Delegate, lpfnPhoneCreateProc As PhoneEvent_Delegate) As Integer
    ''' <summary>
    ''' dwNumLines, dwNumPhones and lpdwTSPIOptions are written back by the provider. The completion
    ''' callback has AsyncCompletion's shape and must stay referenced until shutdown.
    ''' </summary>
    Public Delegate Function TSPI_providerInit_Delegate(dwTSPIVersion As Integer, dwPermanentProviderID As Integer, dwLineDeviceIDBase As Integer, dwPhoneDeviceIDBase As Integer, ByRef dwNumLines As Integer, ByRef dwNumPhones As Integer, lpfnCompletionProc As AsyncCompletion_Delegate, ByRef lpdwTSPIOptions As Integer) As Integer
    ''' <summary>
    ''' After this returns, no bound TSPI_ delegate should be invoked until the provider is
    ''' initialised again.
    ''' </summary>
    Public Delegate Function TSPI_providerShutdown_Delegate(dwTSPIVersion As Integer, dwPermanentProviderID As Integer) As Integer

End Module
