' Turns asynchronous monitor events from the UCClient session into TAPI line and call messages.
' Depending on m_Special, these are queued to applications through QueueMessage or passed to a TSP
' event callback. Device events switch a line between in service and out of service. Connection
' events create, update or retire TapiObject entries and map session state strings to TAPI call
' states through TapiCallState. Delayed replies go out on the thread pool, and newly added
' entities grow m_DeviceList and are announced with LINE_CREATE.
Imports System.Runtime.InteropServices
Imports System.Threading

Imports UCClient.Interfaces

Partial Public Class Tapi32

#Region "Service Base Functions"

    ''' <summary>
    ''' The monitor id prefix picks device or connection handling, and any other prefix is ignored.
    ''' The body runs under mrSync, so concurrent events cannot interleave their object lookups and
    ''' state updates. Errors go to HandleError and execution resumes at the next statement.
    ''' </summary>
    Private Sub m_Session_AsyncMonitor(ByVal sMonitorId As String, ByVal sEventName As String, ByVal xPacket As UCClient.dbPacket) Handles m_Session.AsyncMonitor
        On Error GoTo errorhandler
        SyncLock mrSync
            DebugOutput(2, "Monitor " & sMonitorId & ": " & sEventName & ", " & xPacket.DebugOutput())

            ' The packet's Id finds the device object. Its oObject packet is created on first use
            ' and only remembers the last reported device state.
            If Left(sMonitorId, 6) = "UC-DEV" Then
                Dim oDev As Tapi32.TapiObject = FetchObject(xPacket.Value("Id").ToString())
                If oDev Is Nothing Then
                    Exit Sub
                End If
                If oDev.oObject Is Nothing Then
                    oDev.oObject = New UCClient.dbPacket
                End If

                ' ONLINE and OFFLINE map straight to LINEDEVSTATE values. Any other state counts
                ' as a return to service only if the stored state is OFFLINE. So "OFFLINE"
                ' followed by "BUSY" reports in service once, and a later "BUSY" reports nothing.
                Select Case UCase(xPacket.Value("Values\State"))
                    Case "ONLINE"
                        QueueMessage(oDev.Handle, TapiMessages.LINE_LINEDEVSTATE, oDev.LineInstance, LINEDEVSTATE_INSERVICE, 0, 0)
                    Case "OFFLINE"
                        QueueMessage(oDev.Handle, TapiMessages.LINE_LINEDEVSTATE, oDev.LineInstance, LINEDEVSTATE_OUTOFSERVICE, 0, 0)
                    Case Else
                        If oDev.oObject.Value("State") = "OFFLINE" Then
                            QueueMessage(oDev.Handle, TapiMessages.LINE_LINEDEVSTATE, oDev.LineInstance, LINEDEVSTATE_INSERVICE, 0, 0)
                        End If
                End Select

                ' The state is stored upper-cased, so the OFFLINE test above is effectively
                ' case-insensitive.
                oDev.oObject.Value("State") = UCase(xPacket.Value("Values\State"))

            ElseIf Left(sMonitorId, 7) = "UC-CONN" Then
                Dim oConn As Tapi32.TapiObject
                Dim oDev As Tapi32.TapiObject
                oConn = FetchObject(xPacket.Value("Id").ToString())

                ' xValues carries the connection's current attributes and replaces the stored
                ' packet further down.
                Dim xValues As UCClient.dbPacket = xPacket.SubPacket("Values", True)
                Dim iHandle As Integer
                Dim iInstance As Integer
                ' iDisconnectInd stays 0 until the CONNECTED/DISCONNECTED checks further down, so
                ' the new-connection messages are sent with 0.
                Dim iDisconnectInd As Integer

                ' REMOVE marks a known connection COMPLETED and ends it per integration. TSP goes
                ' through the callback, ADP gets DISCONNECTED then IDLE, Oak gets IDLE after 1500
                ' ms, and all others get IDLE at once. An unknown connection id is ignored.
                If sEventName = "REMOVE" Then
                    If Not oConn Is Nothing Then
                        oConn.oObject.Value("State") = "COMPLETED"

                        If m_Special = specialTSP Then
                            ' The device key is the number from character 9 of the monitor id
                            ' onward, e.g. "UC-CONN:17" gives Mid = "17", so FetchObject(17).
                            oDev = FetchObject(CInt(Mid(sMonitorId, 9)))
                            SendTspConnMessage(oDev, oConn, TapiMessages.LINE_CALLSTATE, LINECALLSTATE_IDLE, 0, 0)
                        ElseIf m_Special = specialADP Then
                            iHandle = oConn.Handle
                            iInstance = oConn.LineInstance
                            QueueMessage(iHandle, TapiMessages.LINE_CALLSTATE, iInstance, LINECALLSTATE_DISCONNECTED, LINEDISCONNECTMODE_NORMAL, 0)
                            QueueMessage(iHandle, TapiMessages.LINE_CALLSTATE, iInstance, LINECALLSTATE_IDLE, 0, 0)
                        ElseIf m_Special = specialOak Then
                            QueueMessageDelay(oConn.Handle, TapiMessages.LINE_CALLSTATE, oConn.LineInstance, LINECALLSTATE_IDLE, 0, 0, 1500)
                        Else
                            QueueMessage(oConn.Handle, TapiMessages.LINE_CALLSTATE, oConn.LineInstance, LINECALLSTATE_IDLE, 0, 0)
                        End If
                    End If
                Else
                    If Not oConn Is Nothing Then
                        ' InStr returns a position, so any nonzero match counts as True. PureCT
                        ' reaches the new-call check only when m_SpecialOptions contains
                        ' "NewCallId". Because "NoNewCallId" also contains that text, it passes
                        ' here but is then refused by the inner test.
                        If m_Special <> specialPureCT OrElse InStr(m_SpecialOptions, "NewCallId", CompareMethod.Text) Then
                            ' A different CallId on a connection past CREATING is treated as a new
                            ' call on a busy line. TSP only refreshes call info. Other
                            ' integrations retire the old call with IDLE and register a fresh
                            ' object at NewConnection.
                            If InStr(m_SpecialOptions, "NoNewCallId", CompareMethod.Text) <= 0 _
                               AndAlso xValues.Value("CallId") <> oConn.oObject.Value("CallId") _
                               AndAlso oConn.oObject.Value("State") <> "CREATING" Then
                                ' New Call on a busy line
                                If m_Special = specialTSP Then
                                    ' TSP Specials
                                    oDev = FetchObject(CInt(Mid(sMonitorId, 9)))
                                    SendTspConnMessage(oDev, oConn, TapiMessages.LINE_CALLINFO, LINECALLINFOSTATE_ALL, 0, 0)
                                Else
                                    oConn.oObject.Value("State") = "COMPLETED"
                                    If m_Special = specialOak Then
                                        QueueMessageDelay(oConn.Handle, TapiMessages.LINE_CALLSTATE, oConn.LineInstance, LINECALLSTATE_IDLE, 0, 0, 1500)
                                    Else
                                        QueueMessage(oConn.Handle, TapiMessages.LINE_CALLSTATE, oConn.LineInstance, LINECALLSTATE_IDLE, 0, 0)
                                    End If

                                    ' With oConn cleared, the later duplicate-state and LastState
                                    ' logic treats the call as new.
                                    oConn = Nothing
                                    GoTo NewConnection
                                End If
                            End If
                        End If

                        ' Oak's _LastState is carried over because the whole stored packet is
                        ' replaced on the next line.
                        If m_Special = specialOak AndAlso Not oConn.oObject Is Nothing Then
                            xValues.Value("_LastState") = oConn.oObject.Value("_LastState")
                        End If

                        oConn.oObject = xValues

                        iHandle = oConn.Handle
                        iInstance = oConn.LineInstance
                    Else
' A missing device ends the event without any message. AddObject registers the connection under
' the device's handle, line index and instance, and returns the new call handle.
NewConnection:
                        oDev = FetchObject(CInt(Mid(sMonitorId, 9)))
                        If oDev Is Nothing Then
                            Exit Sub
                        End If

                        iInstance = oDev.LineInstance
                        iHandle = AddObject("Connection", xValues, oDev.Handle, oDev.LineIndex, oDev.LineInstance)
                        DebugOutput(2, ">>> AddObject: " & xValues.Id & ", " & oDev.Handle & "," & oDev.LineHandle & ", " & oDev.LineHandle & " = " & iHandle)

                        If m_Special = specialTSP Then
                            ' For TSP, the new object is fetched back by Id. LINE_NEWCALL is
                            ' invoked with a 4-byte unmanaged buffer, into which the TSP writes
                            ' its own call handle. That handle is read into TspHandle before the
                            ' buffer is freed.
                            oConn = FetchObject(xValues.Id)

                            If Not oDev.EventProc Is Nothing Then
                                Dim iConn As IntPtr = Marshal.AllocHGlobal(4)

                                oDev.EventProc.Invoke(CUInt(oDev.TspHandle), 0, TapiMessages.LINE_NEWCALL, CType(CULng(iHandle), UIntPtr), CType(CULng(iConn.ToInt64()), UIntPtr), UIntPtr.Zero)

                                oConn.TspHandle = Marshal.ReadInt32(iConn)
                                Marshal.FreeHGlobal(iConn)
                            End If
                        Else
                            ' Applications first get LINE_APPNEWCALL with the new handle and
                            ' owner|monitor privileges. DIALING is preceded by DIALTONE, and
                            ' RINGBACK by DIALTONE then DIALING, so the states an application
                            ' expects come before the actual state sent below.
                            QueueMessage(oDev.Handle, TapiMessages.LINE_APPNEWCALL, iInstance, 0, iHandle, LINECALLPRIVILEGE.LINECALLPRIVILEGE_OWNER Or LINECALLPRIVILEGE.LINECALLPRIVILEGE_MONITOR)

                            Select Case UCase(xValues.Value("State"))
                                Case "DIALING"
                                    QueueMessage(iHandle, TapiMessages.LINE_CALLSTATE, iInstance, TapiCallState("DIALTONE"), iDisconnectInd, LINECALLPRIVILEGE.LINECALLPRIVILEGE_OWNER Or LINECALLPRIVILEGE.LINECALLPRIVILEGE_MONITOR)

                                Case "RINGBACK"
                                    QueueMessage(iHandle, TapiMessages.LINE_CALLSTATE, iInstance, TapiCallState("DIALTONE"), iDisconnectInd, LINECALLPRIVILEGE.LINECALLPRIVILEGE_OWNER Or LINECALLPRIVILEGE.LINECALLPRIVILEGE_MONITOR)
                                    QueueMessage(iHandle, TapiMessages.LINE_CALLSTATE, iInstance, TapiCallState("DIALING"), iDisconnectInd, LINECALLPRIVILEGE.LINECALLPRIVILEGE_OWNER Or LINECALLPRIVILEGE.LINECALLPRIVILEGE_MONITOR)
                            End Select
                        End If

                        ' A call first seen as CONNECTED gets extra lead-in states. ADP gets none.
                        ' AM outgoing calls get RINGBACK plus call info. Incoming calls elsewhere
                        ' get OFFERING plus call info, so they look answered rather than already
                        ' connected.
                        Select Case UCase(xValues.Value("State"))
                            Case "CONNECTED"
                                ' for ADP act as is.
                                ' for AddressManager treat incoming call as if talking on the loudspeaker
                                If m_Special = specialADP Then
                                    ' leave this alone
                                ElseIf m_Special = specialAM AndAlso xValues.Value("Direction") = "O" Then
                                    QueueMessage(iHandle, TapiMessages.LINE_CALLSTATE, iInstance, LINECALLSTATE_RINGBACK, iDisconnectInd, LINECALLPRIVILEGE.LINECALLPRIVILEGE_OWNER Or LINECALLPRIVILEGE.LINECALLPRIVILEGE_MONITOR)
                                    QueueMessage(iHandle, TapiMessages.LINE_CALLINFO, iInstance, LINECALLINFOSTATE_ALL, 0, 0)
                                Else
                                    If xValues.Value("Direction") = "I" Then
                                        If m_Special = specialTSP Then
                                            oDev = FetchObject(CInt(Mid(sMonitorId, 9)))
                                            SendTspConnMessage(oDev, oConn, TapiMessages.LINE_CALLSTATE, LINECALLSTATE_OFFERING, iDisconnectInd, LINECALLPRIVILEGE.LINECALLPRIVILEGE_OWNER)
                                            SendTspConnMessage(oDev, oConn, TapiMessages.LINE_CALLINFO, LINECALLINFOSTATE_ALL, 0, 0)
                                        Else
                                            QueueMessage(iHandle, TapiMessages.LINE_CALLSTATE, iInstance, LINECALLSTATE_OFFERING, iDisconnectInd, LINECALLPRIVILEGE.LINECALLPRIVILEGE_OWNER Or LINECALLPRIVILEGE.LINECALLPRIVILEGE_MONITOR)
                                            QueueMessage(iHandle, TapiMessages.LINE_CALLINFO, iInstance, LINECALLINFOSTATE_ALL, 0, 0)
                                        End If
                                    End If
                                End If
                        End Select
                    End If

                    ' A CALLSTATE is suppressed when the state equals the connection's LastState,
                    ' with "y" used when State is absent. A non-TSP new connection has oConn
                    ' Nothing here, so its state is always sent.
                    Dim bSendState As Boolean = True
                    If Not oConn Is Nothing Then
                        bSendState = (oConn.LastState <> xValues.Value("State", "y"))
                    End If

                    ' sLastWho is Static, so it survives between events and is shared by all
                    ' connections. Two CONNECTED events in a row with the same caller Tel suppress
                    ' the second state message. Any non-CONNECTED event resets sLastWho to "x".
                    If m_Special = specialCam Then
                        ' Camserv sends constant state change messages
                        ' This created additional IVR calls
                        Static sLastWho As String = "x"
                        If xValues.Value("State", "y") = "CONNECTED" Then
                            If xValues.Value("Call\CallerContact\Tel") = sLastWho Then
                                bSendState = False
                            End If
                            sLastWho = xValues.Value("Call\CallerContact\Tel")
                        Else
                            sLastWho = "x"
                        End If
                    End If

                    ' CONNECTED and DISCONNECTED carry LINEDISCONNECTMODE_NORMAL as the mode
                    ' parameter, and every other state sends 0.
                    If UCase(xValues.Value("State")) = "CONNECTED" Then
                        iDisconnectInd = LINEDISCONNECTMODE_NORMAL
                    End If

                    If UCase(xValues.Value("State")) = "DISCONNECTED" Then
                        iDisconnectInd = LINEDISCONNECTMODE_NORMAL
                    End If

                    If m_Special = specialTSP Then
                        ' The device is looked up again by the monitor id, because the REMOVE and
                        ' update paths may not have set oDev. A missing device drops both
                        ' messages.
                        oDev = FetchObject(CInt(Mid(sMonitorId, 9)))
                        If oDev Is Nothing Then
                            Exit Sub
                        End If

                        If bSendState Then
                            SendTspConnMessage(oDev, oConn, TapiMessages.LINE_CALLSTATE, TapiCallState(xValues.Value("State")), iDisconnectInd, LINECALLPRIVILEGE.LINECALLPRIVILEGE_OWNER)
                        End If

                        ' Call info is sent on every update, even when the state message was
                        ' suppressed.
                        SendTspConnMessage(oDev, oConn, TapiMessages.LINE_CALLINFO, LINECALLINFOSTATE_ALL, 0, 0)
                    Else
                        If bSendState Then
                            QueueMessage(iHandle, TapiMessages.LINE_CALLSTATE, iInstance, TapiCallState(xValues.Value("State")), iDisconnectInd, LINECALLPRIVILEGE.LINECALLPRIVILEGE_OWNER Or LINECALLPRIVILEGE.LINECALLPRIVILEGE_MONITOR)
                        End If
                        ' Call info is queued on every update, whatever bSendState says.
                        QueueMessage(iHandle, TapiMessages.LINE_CALLINFO, iInstance, LINECALLINFOSTATE_ALL, 0, 0)
                    End If

                    If Not oConn Is Nothing Then
                        ' LastState is written after sending, so the next event is compared
                        ' against the state just reported.
                        oConn.LastState = xValues.Value("State")
                    End If

                End If

            Else
                Exit Sub
            End If
        End SyncLock

        Exit Sub

errorhandler:
        HandleError("Tapi32.m_Session_AsyncMonitor", Err)
        Resume Next
    End Sub

    ''' <summary>
    ''' Logs each asynchronous response at debug level 1.
    ''' </summary>
    Private Sub m_Session_AsyncResponse(ByVal sRequestId As String, ByVal Result As UCClient.dbResult) Handles m_Session.AsyncResponse
        On Error GoTo errorhandler

        DebugOutput(1, "Response " & sRequestId & ": " & Result.DebugOutput)
        If Left(sRequestId, 8) = "PENDING:" Then
            Dim iResult As Integer = LINEERR_OPERATIONFAILED
            If Result.Success Or Result.Pending Then
                iResult = 0
            End If
        End If

        Exit Sub

errorhandler:
        HandleError("Tapi32.m_Session_AsyncResponse", Err)
        Resume Next
    End Sub

    ''' <summary>
    ''' Returns a new lower-case GUID, either as 36 characters with hyphens or, with bRaw, as 32 hex
    ''' characters without them.
    ''' </summary>
    Public Function GetGuid(Optional ByVal bRaw As Boolean = False) As String
        On Error GoTo errorhandler
        If bRaw Then
            GetGuid = Replace(Guid.NewGuid.ToString.ToLower, "-", "")
        Else
            GetGuid = Guid.NewGuid.ToString.ToLower
        End If

        Exit Function

errorhandler:
        HandleError("Tapi32.GetGuid", Err)
        Resume Next
    End Function

    ''' <summary>
    ''' Maps session state names, case-insensitively, to LINECALLSTATE values. A name not listed
    ''' returns 0, the Integer default. Oak reports CONFERENCED as CONNECTED, and ADP reports
    ''' DISCONNECTED as CONNECTED. CREATING and DIALTONE both give DIALTONE, RINGING and DIALBACK
    ''' give OFFERING, and HELD and PARKED give ONHOLD.
    ''' </summary>
    Public Function TapiCallState(ByVal sState As String) As Integer
        On Error GoTo errorhandler

        Select Case UCase(sState)
            Case "CREATING"
                TapiCallState = LINECALLSTATE_DIALTONE
            Case "BUSY"
                TapiCallState = LINECALLSTATE_BUSY
            Case "COMPLETED"
                TapiCallState = LINECALLSTATE_IDLE
            Case "CONFERENCED"
                If m_Special = specialOak Then
                    Return LINECALLSTATE_CONNECTED
                Else
                    TapiCallState = LINECALLSTATE_CONFERENCED
                End If
            Case "CONNECTED"
                TapiCallState = LINECALLSTATE_CONNECTED
            Case "DIALBACK"
                TapiCallState = LINECALLSTATE_OFFERING
            Case "DIALING"
                TapiCallState = LINECALLSTATE_DIALING
            Case "DIALTONE"
                TapiCallState = LINECALLSTATE_DIALTONE
            Case "DISCONNECTED"
                TapiCallState = IIf(m_Special = specialADP, LINECALLSTATE_CONNECTED, LINECALLSTATE_DISCONNECTED)
            Case "HELD"
                TapiCallState = LINECALLSTATE_ONHOLD
            Case "HELDXFER"
                TapiCallState = LINECALLSTATE_ONHOLDPENDTRANSFER
            Case "NETWORK"
                TapiCallState = LINECALLSTATE_PROCEEDING
            Case "PARKED"
                TapiCallState = LINECALLSTATE_ONHOLD
            Case "RINGBACK"
                TapiCallState = LINECALLSTATE_RINGBACK
            Case "RINGING"
                TapiCallState = LINECALLSTATE_OFFERING
            Case "UNKNOWN"
                TapiCallState = LINECALLSTATE_UNKNOWN
        End Select

        Exit Function

errorhandler:
        HandleError("Tapi32.TapiCallState", Err)
        Resume Next
    End Function

    ''' <summary>
    ''' Builds the LINECALLFEATURE bitmask allowed in each session state. Unlisted states return 0,
    ''' the same as COMPLETED, so no feature is offered. For example, CONNECTED allows blind
    ''' transfer, drop, digits, hold, conference setup and transfer setup.
    ''' </summary>
    Public Function TapiCallFeatures(ByVal sState As String) As Integer
        On Error GoTo errorhandler

        Select Case UCase(sState)
            Case "BUSY"
                TapiCallFeatures = LINECALLFEATURE_DROP
            Case "COMPLETED"
                TapiCallFeatures = 0
            Case "CONFERENCED"
                TapiCallFeatures = LINECALLFEATURE_DROP Or LINECALLFEATURE_GENERATEDIGITS Or LINECALLFEATURE_HOLD
            Case "CONNECTED"
                TapiCallFeatures = LINECALLFEATURE_BLINDTRANSFER _
                            Or LINECALLFEATURE_DROP Or LINECALLFEATURE_GENERATEDIGITS _
                            Or LINECALLFEATURE_HOLD Or LINECALLFEATURE_SETUPCONF _
                            Or LINECALLFEATURE_SETUPTRANSFER
            Case "DIALBACK"
                TapiCallFeatures = LINECALLFEATURE_ANSWER Or LINECALLFEATURE_DROP
            Case "DIALING"
                TapiCallFeatures = LINECALLFEATURE_DROP Or LINECALLFEATURE_GENERATEDIGITS
            Case "DIALTONE"
                TapiCallFeatures = LINECALLFEATURE_DIAL Or LINECALLFEATURE_DROP _
                             Or LINECALLFEATURE_GENERATEDIGITS
            Case "DISCONNECTED"
                TapiCallFeatures = LINECALLFEATURE_DROP
            Case "HELD"
                TapiCallFeatures = LINECALLFEATURE_UNHOLD
            Case "HELDXFER"
                TapiCallFeatures = LINECALLFEATURE_UNHOLD
            Case "NETWORK"
                TapiCallFeatures = LINECALLFEATURE_GENERATEDIGITS
            Case "PARKED"
                TapiCallFeatures = LINECALLFEATURE_GENERATETONE
            Case "RINGBACK"
                TapiCallFeatures = LINECALLFEATURE_DROP Or LINECALLFEATURE_GENERATEDIGITS
            Case "RINGING"
                TapiCallFeatures = LINECALLFEATURE_REDIRECT Or LINECALLFEATURE_ANSWER
            Case "UNKNOWN"
                TapiCallFeatures = LINECALLFEATURE_DROP
        End Select

        Exit Function

errorhandler:
        HandleError("Tapi32.TapiCallFeatures", Err)
        Resume Next
    End Function

    ''' <summary>
    ''' Packs the five values into an object array by position and hands them to the thread pool, so
    ''' the reply arrives after the caller has returned. SendDelayedReply_Async must unpack them in
    ''' the same order.
    ''' </summary>
    Public Sub SendDelayedReply(ByVal dwRequestId As Integer, ByVal iInstance As Integer, ByVal iParam1 As Integer, ByVal iParam2 As Integer, ByVal iParam3 As Integer)
        On Error GoTo errorhandler
        ThreadPool.QueueUserWorkItem(AddressOf SendDelayedReply_Async, New Object() {dwRequestId, iInstance, iParam1, iParam2, iParam3})
        Exit Sub

errorhandler:
        HandleError("Tapi32.SendDelayedReply", Err)
        Resume Next
    End Sub

    ''' <summary>
    ''' The values are read back by array position. For TSP, the completion procedure receives the
    ''' request id and iParam2 as the result. Other integrations queue LINE_REPLY with handle 0.
    ''' </summary>
    Public Sub SendDelayedReply_Async(ByVal state As Object)
        On Error GoTo errorhandler
        Dim dwRequestId, iInstance, iParam1, iParam2, iParam3 As Integer
        dwRequestId = state(0)
        iInstance = state(1)
        iParam1 = state(2)
        iParam2 = state(3)
        iParam3 = state(4)

        If m_Special = specialTSP Then
            If m_AsyncProc IsNot Nothing Then
                DebugOutput(2, "AsyncReply: " & dwRequestId & "=" & iParam2)
                m_AsyncProc.Invoke(CUInt(dwRequestId), iParam2)
            End If

        Else
            QueueMessage(0, TapiMessages.LINE_REPLY, iInstance, iParam1, iParam2, iParam3)
        End If

        Exit Sub

errorhandler:
        HandleError("Tapi32.SendDelayedReply_Async", Err)
        Resume Next
    End Sub

    ''' <summary>
    ''' ReDim Preserve with upper bound Ix grows the list by exactly one slot: a length of 3 becomes
    ''' indexes 0 to 3, and the new entry sits at 3. Each entry's Index therefore matches its
    ''' position.
    ''' </summary>
    Private Sub m_Entities_Added(ByVal sEntityId As String, ByVal _Entity As UCClient.Entity) Handles m_Entities.Added
        On Error GoTo errorhandler
        Dim Ix As Integer = m_DeviceList.Length

        ReDim Preserve m_DeviceList(Ix)

        m_DeviceList(Ix).Index = Ix
        m_DeviceList(Ix).Id = _Entity.Id
        m_DeviceList(Ix).ShortName = _Entity.Value("ShortName")
        m_DeviceList(Ix).Name = _Entity.Value("Name")

        ' TSP does not get the LINE_CREATE message. Other integrations receive the new index Ix as
        ' the device id parameter.
        If m_Special = specialTSP Then
            Exit Sub
        End If
        QueueMessage(0, TapiMessages.LINE_CREATE, 0, Ix, 0, 0)
        Exit Sub

errorhandler:
        HandleError("Tapi32.m_Entities_Added", Err)
        Resume Next
    End Sub

#End Region
End Class
