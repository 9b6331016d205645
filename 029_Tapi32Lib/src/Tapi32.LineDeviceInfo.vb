' Answers TAPI-style line query calls by filling buffers owned by the caller, which arrive as raw
' addresses held in Int64 values. Most functions follow the same path. They read the caller's
' dwTotalSize from offset 0 and build a managed TapiDef structure with mostly fixed values. Any
' strings go into its mem area through AddNextData, which advances dwNextOffset. The structure is
' then marshalled into a temporary HGlobal block, and CopyMemory copies dwUsedSize bytes to the
' caller, or the function writes an inflated needed size at offset 4 when the buffer is too small.
' lineGetMessage takes entries from the shared m_Messages queue, signalled by m_Event, and
' lineHold passes a command to the server through m_Session. Runtime errors go to HandleError, and
' Resume Next then carries on with the following statement.
Option Strict Off
Option Explicit On


Partial Public Class Tapi32

    ''' <summary>
    ''' Returns one fixed country entry whatever dwCountryID is asked for; dwUsedSize works out to
    ''' 24 + 24 + 20 = 68 bytes, so the caller needs a buffer of at least 68 bytes.
    ''' </summary>
    Public Function lineGetCountry(ByVal bWide As Boolean, ByVal dwCountryID As Integer, ByVal dwAPIVersion As Integer, ByVal lpLineCountryList As Int64) As Integer

        On Error GoTo ErrorHandler

        Dim tmpStruct As TapiDef.LINECOUNTRYLIST
        Dim dwTotalSize As Integer

        tmpStruct = New TapiDef.LINECOUNTRYLIST
        ' A zero pointer leaves dwTotalSize at 0, so the fit test below fails.
        If (lpLineCountryList <> 0) Then
            dwTotalSize = Runtime.InteropServices.Marshal.ReadInt32(New IntPtr(lpLineCountryList))
        End If

        tmpStruct.dwNumCountries = 1
        tmpStruct.dwCountryListOffset = 24
        tmpStruct.dwCountryListSize = 24 + 20
        tmpStruct.dwCountryID = 1
        tmpStruct.dwCountryCode = 1
        tmpStruct.dwNextCountryID = 101
        tmpStruct.dwCountryNameOffset = 0
        tmpStruct.dwCountryNameSize = 0
        tmpStruct.dwSameAreaRuleOffset = 0
        tmpStruct.dwSameAreaRuleSize = 0
        tmpStruct.dwLongDistanceRuleOffset = 0
        tmpStruct.dwLongDistanceRuleSize = 0
        tmpStruct.dwInternationalRuleOffset = 0
        tmpStruct.dwInternationalRuleSize = 0

        tmpStruct.dwUsedSize = 24 + 24 + 20

        DebugOutput(1, "lineGetCountry: {0}", dwCountryID & "," & dwAPIVersion & "," & lpLineCountryList.ToString & IIf(bWide, ",Wide", ",Ansi"))

        ' Copies exactly dwUsedSize bytes, so caller memory past the filled part stays untouched
        ' even though the managed structure may be larger.
        If tmpStruct.dwUsedSize <= dwTotalSize Then
            tmpStruct.dwTotalSize = dwTotalSize
            ' The temporary block is sized to the whole marshalled structure; fDeleteOld is False
            ' because the block is freshly allocated and holds nothing to release, and it is freed
            ' straight after the copy.
            Dim lpLineCountryListbuf As IntPtr = Runtime.InteropServices.Marshal.AllocHGlobal(System.Runtime.InteropServices.Marshal.SizeOf(tmpStruct))
            Runtime.InteropServices.Marshal.StructureToPtr(tmpStruct, lpLineCountryListbuf, False)
            CopyMemory(New IntPtr(lpLineCountryList), lpLineCountryListbuf, tmpStruct.dwUsedSize)
            Runtime.InteropServices.Marshal.FreeHGlobal(lpLineCountryListbuf)
            Return lineErr.LINEERR_NONE
        End If

        DebugOutput(1, "Structure too small: lineGetCountry - Given: {0}, Needed: {1}", dwTotalSize, tmpStruct.dwUsedSize)

        ' Offset 4 is the needed-size field; it gets the used size plus a 1000-byte margin, e.g.
        ' 68 becomes 1068, so a caller that retries with that size has room to spare.
        Runtime.InteropServices.Marshal.WriteInt32(New IntPtr(lpLineCountryList + 4), tmpStruct.dwUsedSize + 1000)

        Return lineErr.LINEERR_STRUCTURETOOSMALL
        Exit Function

ErrorHandler:
        ' After logging, Resume Next continues with the statement after the failing one, so the
        ' function may still reach a Return with partly built data.
        HandleError("Tapi32.lineGetCountry", Err)
        Resume Next
    End Function

    ''' <summary>
    ''' Builds capabilities for one line from the device's dbPacket record. The three strings are
    ''' appended after a 252-byte fixed part only when the buffer is larger than that, and a buffer
    ''' that is too small still receives as many bytes as fit.
    ''' </summary>
    Public Function lineGetDevCaps( _
                    ByVal bWide As Boolean, _
                    ByVal hLineApp As Integer, _
                    ByVal dwDeviceID As Integer, _
                    ByVal dwAPIVersion As Integer, _
                    ByVal dwExtVersion As Integer, _
                    ByVal lpLineDevCaps As Int64 _
                ) As Integer

        On Error GoTo ErrorHandler

        ' Turns the global device ID into the zero-based index GetDeviceFromIndex expects, e.g.
        ' base 5 and ID 7 give index 2.
        dwDeviceID = dwDeviceID - m_LineDeviceIDBase

        DebugOutput(1, "lineGetDevCaps: {0}", hLineApp & "," & dwDeviceID & "," & dwAPIVersion & "," & _
                            dwExtVersion & "," & lpLineDevCaps.ToString & IIf(bWide, ",Wide", ",Ansi"))

        Dim dbMyPacket = GetDeviceFromIndex(dwDeviceID)

        ' An unknown index is rejected before the caller's buffer is read or written.
        If dbMyPacket Is Nothing Then
            Return lineErr.LINEERR_BADDEVICEID
        End If

        Dim testBadEAPScenario As Boolean = False

        Dim dwTotalSize As Integer
        If lpLineDevCaps <> 0 Then
            dwTotalSize = Runtime.InteropServices.Marshal.ReadInt32(New IntPtr(lpLineDevCaps))
        End If

        Dim tmpStruct As New TapiDef.LINEDEVCAPS()
        ' Backing store for the variable-length strings, 401 characters long because VB array
        ' bounds are inclusive.
        tmpStruct.mem = New Char(400) {}

        ' Defaults that the branches below may override; only the first matching branch applies,
        ' and a "Hosted" option, matched without regard to case, takes priority over every
        ' m_Special value.
        Dim linename As String = dbMyPacket.Value("Name")
        Dim provider_info As String = "Unified Communications"
        Dim switch_info As String = dbMyPacket.Value("Equipment\PBXFullType", "UC Tapi")
        Dim dwNextOffset As Integer = 0
        Dim dwItemSize As Integer

        If InStr(m_SpecialOptions, "Hosted", CompareMethod.Text) > 0 Then
            provider_info = dbMyPacket.Value("Department")

        ElseIf m_Special = specialAM Or m_Special = specialADP Or m_Special = specialNcall Or m_Special = specialEAP Then
            provider_info = dbMyPacket.Value("Equipment\Name")
            linename = dbMyPacket.Value("ShortName")

        ElseIf m_Special = specialSingular Then
            provider_info = "Avaya"

        ElseIf m_SpecialNumberName Then
            provider_info = dbMyPacket.Value("Equipment\Name")
            linename = dbMyPacket.Value("ShortName")

        ElseIf m_Special = specialRander Then
            ' Left-pads ShortName to four digits and keeps the last four: "42" becomes "000042",
            ' Right gives "0042", so the line name is "EXT0042"; longer numbers lose their leading
            ' digits.
            linename = "EXT" + Right(("0000" & dbMyPacket.Value("ShortName")), 4)

        End If

        ' Val parses the leading numeric part of ShortName (0 if there is none), and Mod keeps the
        ' last six digits, e.g. "12345678" gives 345678.
        tmpStruct.dwPermanentLineID = Val(dbMyPacket.Value("ShortName")) Mod 1000000

        ' The string format follows bWide, the same flag AddNextData uses when it encodes the
        ' strings.
        tmpStruct.dwStringFormat = IIf(bWide, 3, 1)
        tmpStruct.dwAddressModes = 3
        tmpStruct.dwBearerModes = 1
        tmpStruct.dwMediaModes = 4
        If m_Special = specialEAP Then
            tmpStruct.dwMediaModes = 16
        End If
        tmpStruct.dwNumAddresses = 1
        tmpStruct.dwDevCapFlags = 0
        tmpStruct.dwMaxNumActiveCalls = 10
        tmpStruct.dwRingModes = 1
        tmpStruct.dwLineStates = &H440600
        ' ADP mode adds the &H800000 bit to the base feature mask.
        tmpStruct.dwLineFeatures = (&H70010C _
                                    + IIf(m_Special = specialADP, &H800000, 0) _
                                    )

        ' Check for a bad EAP scenario which shows up in an EAP x.5.55-57 (i.e. no more LINECALLINFO structure)
        If m_Special = specialTelefonBuch Then
            ' When set, this flag makes a 240-byte buffer skip the normal success branch below and
            ' take the partial-copy path instead.
            testBadEAPScenario = (dwTotalSize = 240)
        End If

        ' Appends name, provider and switch info in that order. Each call returns the item's
        ' offset and sets dwItemSize, and dwNextOffset grows so the next string follows the
        ' previous one; the buffer size and the 252-byte fixed part are passed in as well.
        If dwTotalSize > 252 Then
            tmpStruct.dwLineNameOffset = AddNextData(bWide, tmpStruct.mem, dwNextOffset, dwItemSize, linename, dwTotalSize, 252)
            tmpStruct.dwLineNameSize = dwItemSize

            tmpStruct.dwProviderInfoOffset = AddNextData(bWide, tmpStruct.mem, dwNextOffset, dwItemSize, provider_info, dwTotalSize, 252)
            tmpStruct.dwProviderInfoSize = dwItemSize

            tmpStruct.dwSwitchInfoOffset = AddNextData(bWide, tmpStruct.mem, dwNextOffset, dwItemSize, switch_info, dwTotalSize, 252)
            tmpStruct.dwSwitchInfoSize = dwItemSize
        End If

        ' A 240-byte buffer gets a used size of exactly 240 so it counts as fitting; any other
        ' size gets 252 plus the string bytes, e.g. 252 when no strings were added.
        If dwTotalSize = 240 Then
            tmpStruct.dwUsedSize = 240
        Else
            tmpStruct.dwUsedSize = dwNextOffset + 252
        End If

        tmpStruct.dwNeededSize = tmpStruct.dwUsedSize

        If tmpStruct.dwUsedSize <= dwTotalSize And Not testBadEAPScenario Then
            tmpStruct.dwTotalSize = dwTotalSize
            Dim lpLineDevCapsbuf As IntPtr = Runtime.InteropServices.Marshal.AllocHGlobal(System.Runtime.InteropServices.Marshal.SizeOf(tmpStruct))
            Runtime.InteropServices.Marshal.StructureToPtr(tmpStruct, lpLineDevCapsbuf, False)
            CopyMemory(New IntPtr(lpLineDevCaps), lpLineDevCapsbuf, tmpStruct.dwUsedSize)
            Runtime.InteropServices.Marshal.FreeHGlobal(lpLineDevCapsbuf)
            lineGetDevCaps = lineErr.LINEERR_NONE
            Return lineGetDevCaps
        End If

        ' Partial path: copies only Math.Min(used, total) bytes, so nothing is written past the
        ' size the caller declared, and the header fields that fit still reach the caller.
        tmpStruct.dwTotalSize = dwTotalSize
        Dim lpLineDevCapsbuf2 As IntPtr = Runtime.InteropServices.Marshal.AllocHGlobal(System.Runtime.InteropServices.Marshal.SizeOf(tmpStruct))
        Runtime.InteropServices.Marshal.StructureToPtr(tmpStruct, lpLineDevCapsbuf2, False)
        Dim buffer As IntPtr = New IntPtr(lpLineDevCaps)
        CopyMemory(buffer, lpLineDevCapsbuf2, Math.Min(tmpStruct.dwUsedSize, dwTotalSize))
        Runtime.InteropServices.Marshal.FreeHGlobal(lpLineDevCapsbuf2)
        DebugOutput(1, "Structure too small: lineGetDevCaps - Given: {0}, Needed: {1}", dwTotalSize, tmpStruct.dwUsedSize)
        ' Overwrites the copied needed size with used plus 1000, e.g. a 100-byte buffer with used
        ' size 252 reads back 1252; this path still returns LINEERR_NONE, not STRUCTURETOOSMALL.
        Runtime.InteropServices.Marshal.WriteInt32(New IntPtr(lpLineDevCaps + 4), tmpStruct.dwUsedSize + 1000)

        lineGetDevCaps = lineErr.LINEERR_NONE
        Exit Function

ErrorHandler:
        HandleError("Tapi32.lineGetDevCaps", Err)
        Resume Next

    End Function

    ''' <summary>
    ''' Logs the request and reports success without writing anything to lpDeviceConfig.
    ''' </summary>
    Public Function lineGetDevConfig(ByVal bWide As Boolean, ByVal dwDeviceID As Integer, ByVal lpDeviceConfig As Int64, ByVal lpszDeviceClass As String) As Integer

        On Error GoTo ErrorHandler

        dwDeviceID = dwDeviceID - m_LineDeviceIDBase

        DebugOutput(1, "lineGetDevConfig: {0}", dwDeviceID & "," & lpDeviceConfig.ToString & "," & lpszDeviceClass & IIf(bWide, ",Wide", ",Ansi"))

        Return lineErr.LINEERR_NONE
        Exit Function

ErrorHandler:
        HandleError("Tapi32.lineGetDevConfig", Err)
        Resume Next
    End Function

    Public Function lineGetIcon(ByVal bWide As Boolean, ByVal dwDeviceID As Integer, ByVal lpszDeviceClass As String, ByVal lphIcon As Int64) As Integer

        On Error GoTo ErrorHandler

        ' Writes a pointer-sized icon handle from the embedded telephone resource into the
        ' caller's slot; the function result is never assigned, so it returns its default value of
        ' 0.
        Runtime.InteropServices.Marshal.WriteIntPtr(New IntPtr(lphIcon), My.Resources.telephone.Handle)
        Exit Function

ErrorHandler:
        HandleError("Tapi32.lineGetIcon", Err)
        Resume Next

    End Function

    ''' <summary>
    ''' Returns LINEERR_NODEVICE for every device class and selector, without touching lpDeviceID.
    ''' </summary>
    Public Function lineGetID( _
                    ByVal bWide As Boolean, _
                    ByVal hLine As Integer, _
                    ByVal dwAddressID As Integer, _
                    ByVal hCall As Integer, _
                    ByVal dwSelect As Integer, _
                    ByVal lpDeviceID As Int64, _
                    ByVal lpszDeviceClass As String, _
                    ByVal hTargetProcess As Integer _
                ) As Integer

        On Error GoTo ErrorHandler

        Return lineErr.LINEERR_NODEVICE

        Exit Function
ErrorHandler:
        HandleError("Tapi32.lineGetID", Err)
        Resume Next
    End Function

    Public Function lineGetLineDevStatus(ByVal bWide As Boolean, ByVal hLine As Integer, ByVal lpLineDevStatus As Int64) As Integer

        On Error GoTo ErrorHandler

        DebugOutput(1, "lineGetLineDevStatus: {0}", hLine & "," & lpLineDevStatus.ToString & IIf(bWide, ",Wide", ",Ansi"))

        ' Find the LINE for this hLine
        Dim curObject As TapiObject = FetchObject(hLine)
        ' The line handle is checked before the caller's buffer is read.
        If curObject Is Nothing Then
            Return lineErr.LINEERR_INVALLINEHANDLE
        End If

        Dim dwTotalSize As Integer
        If lpLineDevStatus <> 0 Then
            dwTotalSize = Runtime.InteropServices.Marshal.ReadInt32(New IntPtr(lpLineDevStatus))
        End If

        Dim tmpStruct As New TapiDef.LINEDEVSTATUS
        tmpStruct.Mem = New Char(400) {}

        tmpStruct.dwOpenMediaModes = 4
        tmpStruct.dwNumActiveCalls = 0
        tmpStruct.dwNumOnHoldCalls = 0
        tmpStruct.dwLineFeatures = &H10C
        ' Fixed status with no variable strings, so the needed size is always 476 bytes.
        tmpStruct.dwUsedSize = 476
        tmpStruct.dwDevStatusFlags = &H44
        tmpStruct.dwNeededSize = tmpStruct.dwUsedSize

        If tmpStruct.dwUsedSize <= dwTotalSize Then
            tmpStruct.dwTotalSize = dwTotalSize

            Dim lpLineDevStatusBuf As IntPtr = Runtime.InteropServices.Marshal.AllocHGlobal(System.Runtime.InteropServices.Marshal.SizeOf(tmpStruct))
            Runtime.InteropServices.Marshal.StructureToPtr(tmpStruct, lpLineDevStatusBuf, False)
            CopyMemory(New IntPtr(lpLineDevStatus), lpLineDevStatusBuf, tmpStruct.dwUsedSize)
            Runtime.InteropServices.Marshal.FreeHGlobal(lpLineDevStatusBuf)
            Return lineErr.LINEERR_NONE
        Else
            DebugOutput(1, "Structure too small: lineGetLineDevStatus - Given: {0}, Needed: {1}", dwTotalSize, tmpStruct.dwUsedSize)
            ' A buffer that is too small is told to grow to 476 + 1000 = 1476 bytes.
            Runtime.InteropServices.Marshal.WriteInt32(New IntPtr(lpLineDevStatus + 4), tmpStruct.dwUsedSize + 1000)
            Return lineErr.LINEERR_STRUCTURETOOSMALL
        End If
        Exit Function

ErrorHandler:
        HandleError("Tapi32.lineGetLineDevStatus", Err)
        Resume Next
    End Function

    ''' <summary>
    ''' Waits at most dwTimeout milliseconds for a queued message, then copies one message into the
    ''' caller's LINEMESSAGE layout.
    ''' </summary>
    Public Function lineGetMessage(ByVal hLineApp As Integer, ByVal lpLineMessage As Int64, ByVal dwTimeout As Integer) As Integer

        On Error GoTo ErrorHandler

        DebugOutput(1, "lineGetMessage: {0}", hLineApp & "," & lpLineMessage.ToString & "," & dwTimeout)

        ' Waits only when the queue looks empty; a timeout is not treated as an error here,
        ' because the check under the lock below decides the outcome.
        If m_Messages.Count <= 0 Then
            m_Event.WaitOne(dwTimeout, True)
        End If

        Dim curMessage As TapiDef.LINEMESSAGE

        SyncLock m_Messages.SyncRoot
            ' Checked again under the lock because another caller may have emptied the queue
            ' between the wait and this point, or the wait may have timed out.
            If m_Messages.Count = 0 Then
                Return lineErr.LINEERR_OPERATIONFAILED
                Exit Function
            End If

            curMessage = CType(m_Messages.Dequeue(), TapiDef.LINEMESSAGE)

            If m_Messages.Count = 0 Then
                ' Resetting the event once the queue is drained makes the next call block in
                ' WaitOne instead of passing straight through.
                m_Event.Reset()
            End If
        End SyncLock

        If curMessage Is Nothing Then
            Return lineErr.LINEERR_OPERATIONFAILED
            Exit Function
        End If

        ' Two 32-bit fields come first, followed by four pointer-sized fields, so on 64-bit they
        ' sit at 8, 16, 24 and 32 and on 32-bit at 8, 12, 16 and 20.
        Runtime.InteropServices.Marshal.WriteInt32(New IntPtr(lpLineMessage + 0), curMessage.hDevice)
        Runtime.InteropServices.Marshal.WriteInt32(New IntPtr(lpLineMessage + 4), curMessage.dwMessageID)
        If IntPtr.Size = 8 Then
            Runtime.InteropServices.Marshal.WriteInt64(New IntPtr(lpLineMessage + 8), curMessage.dwCallbackInstance)
            Runtime.InteropServices.Marshal.WriteInt64(New IntPtr(lpLineMessage + 16), curMessage.dwParam1)
            Runtime.InteropServices.Marshal.WriteInt64(New IntPtr(lpLineMessage + 24), curMessage.dwParam2)
            Runtime.InteropServices.Marshal.WriteInt64(New IntPtr(lpLineMessage + 32), curMessage.dwParam3)
        Else
            Runtime.InteropServices.Marshal.WriteInt32(New IntPtr(lpLineMessage + 8), curMessage.dwCallbackInstance)
            Runtime.InteropServices.Marshal.WriteInt32(New IntPtr(lpLineMessage + 12), curMessage.dwParam1)
            Runtime.InteropServices.Marshal.WriteInt32(New IntPtr(lpLineMessage + 16), curMessage.dwParam2)
            Runtime.InteropServices.Marshal.WriteInt32(New IntPtr(lpLineMessage + 20), curMessage.dwParam3)
        End If
        Return lineErr.LINEERR_NONE
        Exit Function

ErrorHandler:
        HandleError("Tapi32.lineGetMessage", Err)
        Resume Next
    End Function

    ''' <summary>
    ''' Always reports an empty call list, whatever the address or selection.
    ''' </summary>
    Public Function lineGetNewCalls(ByVal hLine As Integer, ByVal dwAddressID As Integer, ByVal dwSelect As Integer, ByVal lpCallList As Int64) As Integer

        On Error GoTo ErrorHandler

        DebugOutput(1, "lineGetNewCalls: {0}", hLine & "," & dwAddressID & "," & _
                            dwSelect & "," & lpCallList.ToString)

        Dim tmpStruct As New TapiDef.LINECALLLIST

        Dim dwTotalSize As Integer
        If lpCallList <> 0 Then
            dwTotalSize = Runtime.InteropServices.Marshal.ReadInt32(New IntPtr(lpCallList))
        End If

        ' 28 bytes, a 24-byte header plus one 4-byte DWORD, with no call entries.
        tmpStruct.dwUsedSize = 24 + 4 'sizeof(DWORD) = 4
        tmpStruct.dwNeededSize = tmpStruct.dwUsedSize
        tmpStruct.dwCallsNumEntries = 0
        tmpStruct.dwCallsSize = 0
        tmpStruct.dwCallsOffset = 0

        If tmpStruct.dwUsedSize <= dwTotalSize Then
            tmpStruct.dwTotalSize = dwTotalSize
            Dim lpCallListbuf As IntPtr = Runtime.InteropServices.Marshal.AllocHGlobal(System.Runtime.InteropServices.Marshal.SizeOf(tmpStruct))
            Runtime.InteropServices.Marshal.StructureToPtr(tmpStruct, lpCallListbuf, False)
            CopyMemory(New IntPtr(lpCallList), lpCallListbuf, tmpStruct.dwUsedSize)
            Runtime.InteropServices.Marshal.FreeHGlobal(lpCallListbuf)
            Return lineErr.LINEERR_NONE

            Exit Function
        End If

        DebugOutput(1, "Structure too small: lineGetNewCalls - Given: {0}, Needed: {1}", dwTotalSize, tmpStruct.dwUsedSize)
        Runtime.InteropServices.Marshal.WriteInt32(New IntPtr(lpCallList + 4), tmpStruct.dwUsedSize + 1000)
        Return lineErr.LINEERR_STRUCTURETOOSMALL

        Exit Function

ErrorHandler:
        HandleError("Tapi32.lineGetNewCalls", Err)
        Resume Next
    End Function

    ''' <summary>
    ''' Reports one location after a 44-byte header and a 68-byte location entry; its strings are
    ''' stored after both, from byte 112 onward.
    ''' </summary>
    Public Function lineGetTranslateCaps(ByVal bWide As Boolean, ByVal hLineApp As Integer, ByVal dwAPIVersion As Integer, ByVal lpTranslateCaps As Int64) As Integer

        On Error GoTo ErrorHandler

        Dim dwNextOffset As Integer = 0
        Dim dwItemSize As Integer

        DebugOutput(1, "lineGetTranslateCaps: {0}", hLineApp & "," & dwAPIVersion & "," & lpTranslateCaps.ToString & IIf(bWide, ",Wide", ",Ansi"))

        Dim dwTotalSize As Integer
        If lpTranslateCaps <> 0 Then
            dwTotalSize = Runtime.InteropServices.Marshal.ReadInt32(New IntPtr(lpTranslateCaps))
        End If

        Dim tmpStruct As New TapiDef.LINETRANSLATECAPS
        tmpStruct.mem = New Char(200) {}

        ' Set even when the buffer is too small, so the list offset is filled in either way.
        tmpStruct.dwLocationListOffset = 44

        ' Location fields are filled only when the buffer holds both fixed parts (112 bytes);
        ' otherwise dwNextOffset stays 0, the used size is 112, and the caller is told to use
        ' 1112.
        If dwTotalSize >= (44 + 68) Then
            tmpStruct.dwNumLocations = 1
            tmpStruct.dwNumCards = 0
            tmpStruct.dwCurrentLocationID = 1
            tmpStruct.dwPermanentLocationID = 1
            ' AddNextData returns an offset within mem, so adding 112 makes it relative to the
            ' start of the whole structure; the empty strings still take their own slots in order.
            tmpStruct.dwLocationNameOffset = AddNextData(bWide, tmpStruct.mem, dwNextOffset, dwItemSize, "My location", 999) + (44 + 68)
            tmpStruct.dwLocationNameSize = dwItemSize
            tmpStruct.dwCountryCode = 44
            tmpStruct.dwCityCodeOffset = AddNextData(bWide, tmpStruct.mem, dwNextOffset, dwItemSize, "0", 999) + (44 + 68)
            tmpStruct.dwCityCodeSize = dwItemSize
            tmpStruct.dwLocalAccessCodeOffset = AddNextData(bWide, tmpStruct.mem, dwNextOffset, dwItemSize, "", 999) + (44 + 68)
            tmpStruct.dwLocalAccessCodeSize = dwItemSize
            tmpStruct.dwLongDistanceAccessCodeOffset = AddNextData(bWide, tmpStruct.mem, dwNextOffset, dwItemSize, "", 999) + (44 + 68)
            tmpStruct.dwLongDistanceAccessCodeSize = dwItemSize
            tmpStruct.dwTollPrefixListOffset = AddNextData(bWide, tmpStruct.mem, dwNextOffset, dwItemSize, "", 999) + (44 + 68)
            tmpStruct.dwTollPrefixListSize = dwItemSize
            tmpStruct.dwCountryID = 44
            tmpStruct.dwOptions = 0
            tmpStruct.dwCancelCallWaitingOffset = AddNextData(bWide, tmpStruct.mem, dwNextOffset, dwItemSize, "", 999) + (44 + 68)
            tmpStruct.dwCancelCallWaitingSize = dwItemSize
            tmpStruct.dwLocationListOffset = 44
            tmpStruct.dwLocationListSize = 68
        End If

        tmpStruct.dwUsedSize = dwNextOffset + (44 + 68)
        tmpStruct.dwNeededSize = tmpStruct.dwUsedSize

        If tmpStruct.dwUsedSize <= dwTotalSize Then
            tmpStruct.dwTotalSize = dwTotalSize
            Dim lpTranslateCapsBuf As IntPtr = Runtime.InteropServices.Marshal.AllocHGlobal(System.Runtime.InteropServices.Marshal.SizeOf(tmpStruct))
            Runtime.InteropServices.Marshal.StructureToPtr(tmpStruct, lpTranslateCapsBuf, False)
            CopyMemory(New IntPtr(lpTranslateCaps), lpTranslateCapsBuf, tmpStruct.dwUsedSize)
            Runtime.InteropServices.Marshal.FreeHGlobal(lpTranslateCapsBuf)
            Return lineErr.LINEERR_NONE
            Exit Function
        End If

        DebugOutput(1, "Structure too small: lineGetTranslateCaps - Given: {0}, Needed: {1}", dwTotalSize, tmpStruct.dwUsedSize)
        Runtime.InteropServices.Marshal.WriteInt32(New IntPtr(lpTranslateCaps + 4), tmpStruct.dwUsedSize + 1000)
        Return lineErr.LINEERR_STRUCTURETOOSMALL
        Exit Function

ErrorHandler:
        HandleError("Tapi32.lineGetTranslateCaps", Err)
        Resume Next
    End Function

    ''' <summary>
    ''' Reports a single provider whose file name goes into mem; like lineGetDevCaps, a buffer that
    ''' is too small still gets a partial copy and LINEERR_NONE.
    ''' </summary>
    Public Function lineGetProviderList(ByVal bWide As Boolean, ByVal dwAPIVersion As Integer, ByVal lpProviderList As Int64) As Integer

        On Error GoTo ErrorHandler

        DebugOutput(1, "lineGetProviderList: {0}", dwAPIVersion & "," & lpProviderList.ToString)

        Dim tmpStruct As New TapiDef.LINEPROVIDERLIST
        tmpStruct.mem = New Char(400) {}

        Dim dwTotalSize As Integer
        If lpProviderList <> 0 Then
            dwTotalSize = Runtime.InteropServices.Marshal.ReadInt32(New IntPtr(lpProviderList))
        End If

        tmpStruct.dwNumProviders = 1
        tmpStruct.dwProviderListSize = 12
        ' The provider entry starts right after the 24-byte header and is 12 bytes long, so the
        ' file name string begins at offset 36.
        tmpStruct.dwProviderListOffset = 24
        tmpStruct.dwPermanentProviderId1 = 1
        tmpStruct.dwPermanentFilenameSize1 = 13
        tmpStruct.dwPermanentFilenameOffset1 = 36

        Dim dwNextOffset As Integer
        Dim dwItemSize As Integer

        ' The returned offset and size are not used, because the file name fields are hard-coded
        ' above; the call only places the string into mem.
        AddNextData(bWide, tmpStruct.mem, dwNextOffset, dwItemSize, "UCFull.tsp", 999)

        ' The used size depends on encoding: 24 + 50 = 74 bytes for wide and 24 + 38 = 62 for
        ' ANSI.
        tmpStruct.dwUsedSize = 24 + IIf(bWide, 50, 38)

        If tmpStruct.dwUsedSize <= dwTotalSize Then
            tmpStruct.dwTotalSize = dwTotalSize
            Dim lpProviderListbuf As IntPtr = Runtime.InteropServices.Marshal.AllocHGlobal(System.Runtime.InteropServices.Marshal.SizeOf(tmpStruct))
            Runtime.InteropServices.Marshal.StructureToPtr(tmpStruct, lpProviderListbuf, False)
            CopyMemory(New IntPtr(lpProviderList), lpProviderListbuf, tmpStruct.dwUsedSize)
            Runtime.InteropServices.Marshal.FreeHGlobal(lpProviderListbuf)
            Return lineErr.LINEERR_NONE
            Exit Function
        End If
        tmpStruct.dwTotalSize = dwTotalSize
        Dim lpProviderListbuf2 As IntPtr = Runtime.InteropServices.Marshal.AllocHGlobal(System.Runtime.InteropServices.Marshal.SizeOf(tmpStruct))
        Runtime.InteropServices.Marshal.StructureToPtr(tmpStruct, lpProviderListbuf2, False)
        Dim buffer As IntPtr = New IntPtr(lpProviderList)
        ' Copies no more than the caller's declared size, so the header reaches the caller even
        ' when the string does not fit.
        CopyMemory(buffer, lpProviderListbuf2, Math.Min(tmpStruct.dwUsedSize, dwTotalSize))
        Runtime.InteropServices.Marshal.FreeHGlobal(lpProviderListbuf2)
        DebugOutput(1, "Structure too small: lineGetProviderList - Given: {0}, Needed: {1}", dwTotalSize, tmpStruct.dwUsedSize)
        Runtime.InteropServices.Marshal.WriteInt32(New IntPtr(lpProviderList + 4), tmpStruct.dwUsedSize + 1000)
        Return lineErr.LINEERR_NONE
        Exit Function

ErrorHandler:
        HandleError("Tapi32.lineGetProviderList", Err)
        Resume Next
    End Function

    ''' <summary>
    ''' Asks the server to hold a call and returns a request ID at once; completion is reported
    ''' later through SendDelayedReply.
    ''' </summary>
    Public Function lineHold(ByVal dwRequestId As Integer, ByVal hCall As Integer) As Integer

        On Error GoTo ErrorHandler

        DebugOutput(1, "lineHold: {0}", hCall)

        ' Find the CALL for this hCall
        Dim [cObj] As TapiObject = FetchObject(hCall)
        ' Unknown call handles fail before any request ID is used up or any packet is sent.
        If [cObj] Is Nothing Then
            Return lineErr.LINEERR_INVALCALLHANDLE
        End If

        ' Send the request to the Server
        Dim dbPacket As New UCClient.dbPacket
        ' -1 means the caller has no ID yet, so the next one is taken from GetNextRequestId; any
        ' other value is used as given.
        If dwRequestId = -1 Then
            dwRequestId = GetNextRequestId()
        End If
        dbPacket.Value("Entity") = "CONNECTION"
        dbPacket.Value("Command") = "Hold"
        dbPacket.Value("Id") = [cObj].Id
        ' The delayed reply is queued right after the packet is sent and does not wait for any
        ' answer from the server; it reuses the request ID and the call's LineInstance.
        m_Session.Send(dbPacket)

        ' Send the reply
        SendDelayedReply(dwRequestId, [cObj].LineInstance, dwRequestId, 0, 0)

        ' The same ID that was handed to SendDelayedReply is returned, so the caller can match it
        ' with the reply that comes later.
        Return dwRequestId
        Exit Function

ErrorHandler:
        HandleError("Tapi32.lineHold", Err)
        Resume Next

    End Function

End Class
