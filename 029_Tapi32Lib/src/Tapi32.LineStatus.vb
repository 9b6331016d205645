' Answers TAPI status queries (address, agent, call info and call status) by filling the caller's
' unmanaged buffer from the object that FetchObject finds for a line or call handle. Every method
' follows the same sequence: look up the object, read the buffer's capacity from its first DWORD,
' fill a managed TapiDef structure, marshal it into temporary unmanaged memory, and copy only
' dwUsedSize bytes into the caller's buffer. When the capacity is too small, each method writes an
' enlarged needed size at offset 4 and returns LINEERR_STRUCTURETOOSMALL. The shared m_Special
' setting switches variant behaviour in lineGetCallInfo.
Imports System.Runtime.InteropServices
Imports UCClient
Partial Public Class Tapi32

    Private d As String

    Public Function lineGetAddressStatus(bWide As Boolean, HLine As Integer, dwAddressID As Integer, lpAddressStatus As Long) As Integer
        ' With Resume Next in the handler, a failing statement is logged and execution continues
        ' at the next statement, so the method can still reach the copy or size check after an
        ' error.
        On Error GoTo ErrorHandler
        DebugOutput(1, "lineGetAddressStatus: {0}", HLine & "," & dwAddressID & "," & lpAddressStatus.ToString() & IIf(bWide, ",Wide", ",Ansi"))

        Dim oD As Tapi32.TapiObject

        oD = FetchObject(HLine)
        If (oD Is Nothing) Then
            Return LINEERR_INVALLINEHANDLE
        End If
        ' An empty ForwardState or DndState is turned into "OFF" further down, so a missing value
        ' counts as not forwarded.
        Dim fwdvalue As String = oD.oObject.Value("ForwardState")
        Dim dndvalue As String = oD.oObject.Value("DndState")
        Dim dwStructSize As Integer
        ' The first DWORD of a TAPI variable-size structure is dwTotalSize, the caller's capacity;
        ' with a zero pointer it stays 0, so the size check below fails.
        If lpAddressStatus <> 0 Then
            dwStructSize = Marshal.ReadInt32(lpAddressStatus)
        End If

        Dim aname = ""
        fwdvalue = IIf(Len(fwdvalue) = 0, "OFF", fwdvalue)
        dndvalue = IIf(Len(dndvalue) = 0, "OFF", dndvalue)

        Dim laddrSt As New TapiDef.LINEADDRESSSTATUS
        laddrSt.dwNumActiveCalls = GetNumCalls(oD.Id, False)
        laddrSt.dwNumOnHoldCalls = GetNumCalls(oD.Id, True)
        ' The constant feature mask is reported unchanged for every address.
        laddrSt.dwAddressFeatures = 7
        ' 64 bytes is the fixed part written for this structure, so dwNeededSize equals it.
        laddrSt.dwUsedSize = 64
        laddrSt.dwNeededSize = laddrSt.dwUsedSize

        ' One forward-all entry is advertised only when forwarding or DND is not OFF (lineForward sets
        ' DND as forward-all without a number). It is placed at offset 64, right after the 64-byte fixed part.
        If fwdvalue <> "OFF" Or dndvalue <> "OFF" Then
            laddrSt.dwForwardNumEntries = 1
            laddrSt.dwForwardSize = 32
            laddrSt.dwForwardOffset = 64
            laddrSt.dwForwardMode = 1 'all
        End If

        ' A caller passing a 64-byte or larger buffer gets the data and dwTotalSize echoed back;
        ' with 40 bytes nothing is copied except the needed-size field.
        If (laddrSt.dwUsedSize <= dwStructSize) Then
            laddrSt.dwTotalSize = dwStructSize
            ' The structure goes into a temporary block first, and only dwUsedSize bytes are
            ' copied from it, so the caller's buffer is written no further than the size just
            ' checked.
            Dim nPtr As IntPtr = Marshal.AllocHGlobal(Marshal.SizeOf(laddrSt))
            Marshal.StructureToPtr(laddrSt, nPtr, False)
            TapiDef.CopyMemory(lpAddressStatus, nPtr, laddrSt.dwUsedSize)
            Marshal.FreeHGlobal(nPtr)
            lineGetAddressStatus = 0
        Else
            DebugOutput(1, "Structure too small: lineGetAddressStatus - Given: {0}, Needed: {1}", dwStructSize, laddrSt.dwUsedSize)
            ' Offset 4 is dwNeededSize; here it reports 64 + 1000 = 1064, more than the real
            ' requirement, so a caller that reallocates to that size has ample room.
            Marshal.WriteInt32(lpAddressStatus + 4, laddrSt.dwUsedSize + 1000)
            lineGetAddressStatus = LINEERR_STRUCTURETOOSMALL
        End If
        Exit Function
ErrorHandler:
        TapiDef.HandleError("Tapi32.lineGetAddressStatus", Err())
        Resume Next
    End Function
    Public Function lineGetAgentStatus(bWide As Boolean, hLine As Integer, dwAddressID As Integer, lpAgentStatus As Long) As Integer
        On Error GoTo ErrorHandler
        DebugOutput(1, "lineGetAgentStatus: {0}", hLine & "," & dwAddressID & "," & lpAgentStatus.ToString())

        Dim oD As Tapi32.TapiObject

        oD = FetchObject(hLine)
        If (oD Is Nothing) Then
            Return LINEERR_INVALLINEHANDLE
        End If
        DebugOutput(1, oD.oObject.DebugOutput(""))
        ' UCase makes the state match below case-insensitive, so "Available" and "AVAILABLE" both
        ' map to ready.
        Dim ec As String = UCase(oD.oObject.Value("AgentState"))

        Dim dwStructSize As Integer
        If lpAgentStatus <> 0 Then
            dwStructSize = Marshal.ReadInt32(lpAgentStatus)
        End If

        Dim status As New TapiDef.LINEAGENTSTATUS
        status.dwNumEntries = 1
        status.dwGroupListOffset = 0
        status.dwGroupListSize = 0
        status.dwActivityID = 0
        status.dwActivitySize = 0
        status.dwActivityOffset = 0
        ' Any state not listed, including an empty value, falls through to Case Else and gets the
        ' value 256.
        Select Case ec
            Case "AVAILABLE"
                status.dwState = LINEAGENTSTATE_READY
            Case "BREAK"
                status.dwState = LINEAGENTSTATE_NOTREADY
            Case "BUSY"
                status.dwState = 8
            Case "LOGGEDOUT"
                status.dwState = LINEAGENTSTATE_LOGGEDOFF
            Case "WRAPUP"
                status.dwState = 128
            Case Else
                status.dwState = 256
        End Select
        ' The valid-states mask is a fixed constant and does not depend on the current state.
        status.dwValidStates = 143
        ' Only the 56-byte fixed part is written; with no group list or activity, the sizes and
        ' offsets above stay 0.
        status.dwUsedSize = 56
        status.dwNeededSize = status.dwUsedSize
        If (status.dwUsedSize) <= dwStructSize Then
            status.dwTotalSize = dwStructSize
            Dim nPtr As IntPtr = Marshal.AllocHGlobal(Marshal.SizeOf(status))
            Marshal.StructureToPtr(status, nPtr, False)
            TapiDef.CopyMemory(lpAgentStatus, nPtr, status.dwUsedSize)
            Marshal.FreeHGlobal(nPtr)
            lineGetAgentStatus = 0
        Else
            DebugOutput(1, "Structure too small: lineGetAgentStatus - Given: {0}, Needed: {1}", dwStructSize, status.dwUsedSize)
            Marshal.WriteInt32(lpAgentStatus + 4, status.dwUsedSize + 1000)
            lineGetAgentStatus = LINEERR_STRUCTURETOOSMALL
        End If
        Exit Function
ErrorHandler:
        TapiDef.HandleError("Tapi32.lineGetAgentStatus", Err())
        Resume Next
    End Function
    Public Function lineGetCallInfo(bWide As Boolean, hCall As Integer, lpCallInfo As Long) As Integer
        On Error GoTo ErrorHandler
        DebugOutput(1, "lineGetCallInfo: {0}", hCall & "," & lpCallInfo.ToString() & IIf(bWide, ",Wide", ",Ansi"))
        Dim oD As Tapi32.TapiObject
        oD = FetchObject(hCall)
        If (oD Is Nothing) Then
            Return LINEERR_INVALCALLHANDLE
        End If
        Dim oConnection = oD.oObject
        If (oConnection Is Nothing) Then
            Return LINEERR_OPERATIONUNAVAIL
        End If
        ' Caller 

        Dim callerNumber As String = oConnection.value("Call\CallerContact\Tel")
        Dim callerName As String = oConnection.value("Call\CallerContact\DisplayName")
        ' Called 
        Dim calledNumber As String = oConnection.value("Call\CalledContact\Tel")
        Dim calledName As String = oConnection.value("Call\CalledContact\DisplayName")
        ' In ADP and Rander modes, names are blanked so they are stored as empty strings;
        ' otherwise LiteralTel replaces the called number when present and falls back to Tel.
        If (m_Special = specialADP) Or (m_Special = specialRander) Then
            callerName = ""
            calledName = ""
        Else
            calledNumber = oConnection.value("Call\CalledContact\LiteralTel", calledNumber)
        End If
        ' Connected
        Dim connectedNumber As String = oConnection.value("Contact\Tel")
        Dim connectedName As String = oConnection.value("Contact\DisplayName")
        ' In Divalto mode, numbers are rewritten to "+" form using the device's location; for
        ' example, with international access "00" the number "0044123" becomes "+44123", and with
        ' national access "0" and country code "33" the number "0123" becomes "+33123".
        If m_Special = specialDivalto Then

            ' Reformat Numbers
            Dim dev As UCClient.dbPacket = m_Entities.Item(oConnection.value("DeviceId"))
            Dim locationId As Integer = dev.value("Equipment\LocationAreaId", 0)
            Dim loc = gLocations.SubPacket("Loc" & locationId)
            Dim internationalAccess As String
            Dim countryAccess As String
            Dim countryCode As String
            ' When the location packet is missing, the numbers are left unchanged; the "x"
            ' defaults keep a field that is absent from matching a normal digit string.
            If (Not loc Is Nothing) Then
                internationalAccess = loc.value("Country\InternationalAccess", "x")
                countryAccess = loc.value("Country\StdAccess", "x")
                countryCode = loc.value("Country\Code", "x")

                ' The international prefix is tested first because it usually starts with the
                ' national one; in the reverse order, "0044123" would become "+33044123".
                If Left(callerNumber, Len(internationalAccess)) = internationalAccess Then
                    callerNumber = "+" & Mid(callerNumber, Len(internationalAccess) + 1)
                ElseIf Left(callerNumber, Len(countryAccess)) = countryAccess Then
                    callerNumber = "+" & countryCode & Mid(callerNumber, Len(countryAccess) + 1)
                End If
                If Left(calledNumber, Len(internationalAccess)) = internationalAccess Then
                    calledNumber = "+" & Mid(calledNumber, Len(internationalAccess) + 1)
                ElseIf Left(calledNumber, Len(countryAccess)) = countryAccess Then
                    calledNumber = "+" & countryCode & Mid(calledNumber, Len(countryAccess) + 1)
                End If
                If Left(connectedNumber, Len(internationalAccess)) = internationalAccess Then
                    connectedNumber = "+" & Mid(connectedNumber, Len(internationalAccess) + 1)
                ElseIf Left(connectedNumber, Len(countryAccess)) = countryAccess Then
                    connectedNumber = "+" & countryCode & Mid(connectedNumber, Len(countryAccess) + 1)
                End If

            End If

        End If
        Dim peer As String = ""
        Dim peerName As String = ""
        Dim direction As String

        Dim dwStructSize As Integer
        Dim dwDataSize As Integer
        Dim dwNeedSize As Integer = 0


        If lpCallInfo <> 0 Then
            dwStructSize = Marshal.ReadInt32(lpCallInfo)
        End If
        Dim lInfo As New TapiDef.LINECALLINFO

        ' ReDim sets an upper bound of 600, i.e. 601 elements, which is the room for all the
        ' strings appended below.
        ReDim lInfo.mem(3 * 200)

        ' In ADP mode, the host recording id is attached to the caller number before it is
        ' written, e.g. "1234#R9".
        If m_Special = specialADP Then
            Dim sRecordingId As String = oConnection.value("Call\HostRecordingId")
            If Len(sRecordingId) > 0 Then
                callerNumber = callerNumber + "#" + sRecordingId
            End If
        End If


        lInfo.dwCalledIDFlags = 12
        ' AddNextData appends the string to mem, returns its offset within mem, sets dwDataSize to
        ' its length and advances dwNeedSize; adding 344 turns that into an offset from the
        ' structure start, because mem follows the 344-byte fixed part.
        lInfo.dwCalledIDOffset = AddNextData(bWide, lInfo.mem, dwNeedSize, dwDataSize, calledNumber, 999) + 344
        lInfo.dwCalledIDSize = dwDataSize
        lInfo.dwCalledIDNameOffset = AddNextData(bWide, lInfo.mem, dwNeedSize, dwDataSize, calledName, 999) + 344
        lInfo.dwCalledIDNameSize = dwDataSize

        ' The call order sets the layout of mem: called number, called name, caller number, caller
        ' name, then the connected pair.
        lInfo.dwCallerIDFlags = 12
        lInfo.dwCallerIDOffset = AddNextData(bWide, lInfo.mem, dwNeedSize, dwDataSize, callerNumber, 999) + 344
        lInfo.dwCallerIDSize = dwDataSize
        lInfo.dwCallerIDNameOffset = AddNextData(bWide, lInfo.mem, dwNeedSize, dwDataSize, callerName, 999) + 344
        lInfo.dwCallerIDNameSize = dwDataSize

        ' Any reason other than transfer, pickup or redirect, including an empty one, is reported
        ' as direct.
        Select Case UCase(oConnection.value("Call\Reason"))
            Case "TRANSFER"
                ' Same as blind if no specific flag for consultative specified in ucweb
                lInfo.dwReason = LINECALLREASON_TRANSFER
                DebugOutput(1, "Transferred: {0}", hCall)
            Case "PICKUP"
                lInfo.dwReason = LINECALLREASON_PICKUP
            Case "REDIRECT"
                lInfo.dwReason = LINECALLREASON_REDIRECT
            Case Else
                lInfo.dwReason = LINECALLREASON_DIRECT
        End Select
        If m_Special = specialOak Then
            direction = UCase(oConnection.value("Call\Direction"))
        Else
            direction = UCase(oConnection.value("Direction"))
        End If
        ' Direction chooses the origin and the remote party (peer): "O" uses the called side, "I"
        ' uses the caller side, and "N" takes whichever side is not the connected number.
        Select Case direction
            Case "O"
                lInfo.dwOrigin = LINECALLORIGIN_OUTBOUND
                peer = calledNumber
                peerName = calledName
            Case "I"
                lInfo.dwOrigin = 128
                ' Call\External defaults to "0", so an inbound call counts as internal unless it
                ' is flagged non-zero.
                If (Val(oConnection.value("Call\External", "0")) = 0) Then
                    lInfo.dwOrigin = LINECALLORIGIN_INTERNAL
                Else
                    lInfo.dwOrigin = LINECALLORIGIN_EXTERNAL
                End If
                peer = callerNumber
                peerName = callerName
            Case "N"
                lInfo.dwOrigin = LINECALLORIGIN_INTERNAL
                If callerNumber = connectedNumber Then
                    peer = calledNumber
                    peerName = calledName
                Else
                    peer = callerNumber
                    peerName = callerName
                End If
            Case Else
                ' With no direction, a call whose called number equals the connected number is
                ' treated as arriving from outside, and the caller becomes the peer; otherwise it
                ' is taken as outbound.
                If Len(connectedNumber) > 0 AndAlso calledNumber = connectedNumber Then
                    lInfo.dwOrigin = LINECALLORIGIN_EXTERNAL
                    peer = callerNumber
                    peerName = callerName
                Else
                    lInfo.dwOrigin = LINECALLORIGIN_OUTBOUND
                    peer = calledNumber
                    peerName = calledName
                End If
        End Select

        ' Connected ID fields are filled only in the listed states and never in AM mode; otherwise
        ' they stay zero and take no space in mem.
        If m_Special <> specialAM Then
            Select Case oConnection.value("State")
                Case "CONNECTED", "CONFERENCED", "HELD", "HELDXFER", "BUSY", "DISCONNECTED", "PARKED"
                    lInfo.dwConnectedIDFlags = 12
                    lInfo.dwConnectedIDOffset = AddNextData(bWide, lInfo.mem, dwNeedSize, dwDataSize, peer, 999) + 344
                    lInfo.dwConnectedIDSize = dwDataSize
                    lInfo.dwConnectedIDNameOffset = AddNextData(bWide, lInfo.mem, dwNeedSize, dwDataSize, peerName, 999) + 344
                    lInfo.dwConnectedIDNameSize = dwDataSize
            End Select
        End If

        ' DigitsOnly strips non-digits before Val, so a trunk value like "T12" yields 12.
        lInfo.dwTrunk = Val(DigitsOnly(oConnection.value("Call\Trunk"), False))
        lInfo.dwCallID = GetCallId(oConnection.Value("CallId"))
        ' A zero call id stops the method with a fixed error code, and the caller's buffer is not
        ' written.
        If lInfo.dwCallID = 0 Then
            TapiDef.HandleError("Tapi32", "Null CallId")
            Return -2147483643
        End If
        lInfo.dwMediaMode = 4

        lInfo.HLine = oD.LineHandle
        lInfo.dwLineDeviceID = oD.LineIndex
        lInfo.dwBearerMode = 1
        ' The total required size is the fixed 344 bytes plus every string appended to mem.
        lInfo.dwUsedSize = dwNeedSize + 344
        lInfo.dwNeededSize = lInfo.dwUsedSize
        ' In Blank and TSP modes, a 324-byte buffer is accepted as is: dwUsedSize is forced to
        ' 324, the check passes, and only 324 bytes are copied.
        If ((m_Special = specialBlank) Or (m_Special = specialTSP)) AndAlso (dwStructSize = 324) Then lInfo.dwUsedSize = dwStructSize

        If (lInfo.dwUsedSize <= dwStructSize) Then
            lInfo.dwTotalSize = dwStructSize
            Dim nPtr As IntPtr = Marshal.AllocHGlobal(Marshal.SizeOf(lInfo))
            Marshal.StructureToPtr(lInfo, nPtr, False)
            TapiDef.CopyMemory(lpCallInfo, nPtr, lInfo.dwUsedSize)
            Marshal.FreeHGlobal(nPtr)
            lineGetCallInfo = 0
        Else
            DebugOutput(1, "Structure too small: lineGetCallInfo - Given: {0}, Needed: {1}", dwStructSize, lInfo.dwUsedSize)
            Marshal.WriteInt32(lpCallInfo + 4, lInfo.dwUsedSize + 1000)
            ' In TSP mode, a too-small buffer still gets its needed size written, but the method
            ' returns success instead of an error.
            If m_Special = specialTSP Then
                Return 0
            Else
                lineGetCallInfo = LINEERR_STRUCTURETOOSMALL
            End If
        End If
        Exit Function
ErrorHandler:
        TapiDef.HandleError("Tapi32.lineGetCallInfo", Err())
        Resume Next
    End Function

    Public Function lineGetCallStatus(hCall As Integer, lpCallStatus As Long) As Integer
        On Error GoTo ErrorHandler
        DebugOutput(1, "lineGetCallStatus: {0}", hCall & "," & lpCallStatus.ToString())
        DebugOutput(1, "lineGetCallStatusFetchB: {0}", hCall & "," & lpCallStatus.ToString())
        Dim oD As Tapi32.TapiObject
        oD = FetchObject(hCall)
        DebugOutput(1, "lineGetCallStatusFetchE: {0}", hCall & "," & lpCallStatus.ToString())
        If (oD Is Nothing) Then
            Return LINEERR_INVALCALLHANDLE
        End If
        Dim dwStructSize As Integer
        If lpCallStatus <> 0 Then
            dwStructSize = Marshal.ReadInt32(lpCallStatus)
        End If

        Dim sInfo As New TapiDef.LINECALLSTATUS
        sInfo.dwCallPrivilege = 6
        ' Both the call state and the allowed features come from the same State string, through
        ' TapiCallState and TapiCallFeatures.
        sInfo.dwCallState = TapiCallState(oD.oObject.value("State"))
        sInfo.dwCallFeatures = TapiCallFeatures(oD.oObject.Value("State"))
        sInfo.dwCallStateMode = 1
        ' The fixed part here is 36 bytes; no variable data is appended, so the needed size equals
        ' it.
        sInfo.dwUsedSize = 36
        sInfo.dwNeededSize = sInfo.dwUsedSize
        If (sInfo.dwUsedSize <= dwStructSize) Then
            sInfo.dwTotalSize = dwStructSize
            Dim nPtr As IntPtr = Marshal.AllocHGlobal(Marshal.SizeOf(sInfo))
            Marshal.StructureToPtr(sInfo, nPtr, False)
            TapiDef.CopyMemory(lpCallStatus, nPtr, sInfo.dwUsedSize)
            Marshal.FreeHGlobal(nPtr)
            DebugOutput(2, "CallStatus: {0}", sInfo.dwCallState & "," & sInfo.dwCallStateMode & "," & sInfo.dwCallFeatures)
            lineGetCallStatus = 0

        Else
            DebugOutput(1, "Structure too small: lineGetCallStatus - Given: {0}, Needed: {1}", dwStructSize, sInfo.dwUsedSize)
            ' As in the other methods, the needed size is reported as 36 + 1000 = 1036.
            Marshal.WriteInt32(lpCallStatus + 4, sInfo.dwUsedSize + 1000)

            lineGetCallStatus = LINEERR_STRUCTURETOOSMALL
        End If
        Exit Function
ErrorHandler:
        TapiDef.HandleError("Tapi32.lineGetCallStatus", Err())
        Resume Next
    End Function


End Class
