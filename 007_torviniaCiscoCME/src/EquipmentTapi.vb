' Translates TAPI line callbacks into device and connection events. LineEvent takes a six-element
' array (line, call, message, three parameters) and handles it under mrSync. It maps
' device-specific messages, line device states and call states onto PostDeviceEvent, SetDevState
' and PostConnectionEvent, using the line handle as the device name and "line-call" as the
' connection id. RestartDevice_Worker closes a device, clears its calls, then reopens and
' snapshots it; the timer, directory changes, RESET commands and one device-specific message all
' lead to it.
Imports System.Runtime.InteropServices
Imports System.Threading

Partial Public Class Equipment
    ''' <summary>
    ''' mrMonitor serialises device opens in Monitor_Worker; mrSync serialises LineEvent handling.
    ''' </summary>
    Private mrMonitor As Object = New Object
    Private mrSync As Object = New Object

    ''' <summary>
    ''' True until the first directory has been parsed; it decides whether to announce the
    ''' connection and send the per-phone reset commands.
    ''' </summary>
    Dim FirstConnect As Boolean = True
    ''' <summary>
    ''' Telnet text collected until the end marker arrives.
    ''' </summary>
    Dim m_Buffer As String = ""

    Public Sub CallEvent(ByVal state As Object)
        On Error GoTo Block0
        GoTo Block1
Block0:
        Common.DealError(Err.Description + " @ CallEvent")
        Resume Next
Block1:
        ' state is an array of device, connection id, state and packet, in the argument order of
        ' PostConnectionEvent.
        PostConnectionEvent(state(0), state(1), state(2), CType(state(3), UCClient.dbPacket))
    End Sub

    Public Sub LineEvent(ByVal state As Object)
        On Error GoTo Block0
        GoTo Block1
Block0:
        Common.DealError(Err.Description + " @ LineEvent")
        Resume Next
Block1:

        Dim htLine As Integer = state(0)
        Dim htCall As Integer = state(1)
        Dim dwMsg As Integer = state(2)
        Dim dwParam1 As Integer = state(3)
        Dim dwParam2 As Integer = state(4)
        Dim dwParam3 As Integer = state(5)

        If gEquipment.m_Debug > 2 Then
            DiagnosticsOutput(String.Format("LineEvent: htLine={0}, htCall={1}, dwMsg={2}, dwParam1={3}, dwParam2={4}, dwParam3={5}", htLine, htCall, Hex(dwMsg), Hex(dwParam1), Hex(dwParam2), Hex(dwParam3)))
        End If

        Dim xValues As New UCClient.dbPacket("Packet")
        Dim sState As String = ""
        Dim sCause As String = ""
        ' The line handle as text serves as the device address throughout.
        Dim sDevice As String = htLine & ""
        Dim bInhibit As Boolean

        Thread.Sleep(25)

        SyncLock mrSync
            Select Case dwMsg
                Case TapiDef.LINE_ADDRESSSTATE
                Case TapiDef.LINE_DEVSPECIFICFEATURE
                    If gEquipment.m_Debug > 0 Then
                        DiagnosticsOutput(String.Format("DevSpecificFeature: htLine={0}, htCall={1}, dwMsg={2}, dwParam1={3}, dwParam2={4}, dwParam3={5}", htLine, htCall, Hex(dwMsg), Hex(dwParam1), Hex(dwParam2), Hex(dwParam3)))
                    End If
                    ' This parameter pair marks the line offline. The whole equipment is reported
                    ' DISCONNECTED only when no device is still Online.
                    If dwParam1 = &H80000014 And dwParam2 = 2 Then
                        bInhibit = False

                        PostDeviceEvent("Update", sDevice, New UCClient.dbPacket("", "State=OFFLINE"))

                        Dim xDev As CiscoDevice

                        For Each xDev In Devices.Values
                            If xDev.Address = sDevice Then
                                xDev.State = "OFFLINE"
                                xDev.Online = False
                            End If
                            If xDev.Online Then bInhibit = True
                        Next

                        If bInhibit Then Exit Select

                        PostEquipmentState("DISCONNECTED")
                    ElseIf dwParam1 = &H80000015 And dwParam2 = 2 Then
                        Dim xDev As CiscoDevice

                        For Each xDev In Devices.Values
                            If xDev.Address = sDevice Then
                                xDev.Online = True
                            End If
                        Next

                    ElseIf dwParam1 = &H80000015 And dwParam2 = 3 Then
                        DiagnosticsOutput("RestartA", sDevice)
                        ThreadPool.QueueUserWorkItem(AddressOf RestartDevice_Worker, sDevice)
                    ElseIf dwParam1 = 29 And dwParam2 = 0 Then
                    End If
                Case TapiDef.LINE_LINEDEVSTATE
                    If gEquipment.m_Debug > 2 Then
                        DiagnosticsOutput(String.Format("DevState: htLine={0}, htCall={1}, dwMsg={2}, dwParam1={3}, dwParam2={4}, dwParam3={5}", htLine, htCall, Hex(dwMsg), Hex(dwParam1), Hex(dwParam2), Hex(dwParam3)))
                    End If
                    Select Case dwParam1
                        ' Values 16 and 32 switch MessageState on and off; 4 and out-of-service
                        ' set ONLINE and OFFLINE; other values are ignored.
                        Case 16
                            PostDeviceEvent("Update", sDevice, New UCClient.dbValues("MessageState=ON"))
                        Case 32
                            PostDeviceEvent("Update", sDevice, New UCClient.dbValues("MessageState=OFF"))
                        Case 4
                            SetDevState(sDevice, "ONLINE")
                        Case TapiDef.LINEDEVSTATE_OUTOFSERVICE
                            SetDevState(sDevice, "OFFLINE")
                        Case 1048576
                    End Select
                Case TapiDef.LINE_CALLINFO
                    ' Call info reuses the call-state path with a state code of -1, so it reaches
                    ' Case -1 and is posted as an UPDATE that keeps the stored state.
                    sState = "UPDATE"
                    dwParam1 = -1
                    GoTo CallState
                Case TapiDef.LINE_CALLSTATE
CallState:
                    Dim xDevice As CiscoDevice = GetDevice(sDevice)

                    If xDevice Is Nothing Then
                        GoTo LineExit
                    End If

                    ' A message with no call handle carries no call to update.
                    If htCall = 0 Then
                        GoTo LineExit
                    End If

                    Select Case dwParam1
                        Case TapiDef.LINECALLSTATE_DISCONNECTED
                            sState = "DISCONNECTED"
                        Case TapiDef.LINECALLSTATE_IDLE
                            sState = "CLEARED"
                            ' IDLE both clears the connection and releases the call on the device.
                            xDevice.CloseCall(htCall)
                        Case TapiDef.LINECALLSTATE_OFFERING
                            sState = "RINGING"
                        Case TapiDef.LINECALLSTATE_DIALTONE
                            sState = "DIALTONE"
                        Case TapiDef.LINECALLSTATE_DIALING
                            sState = "DIALING"
                        Case TapiDef.LINECALLSTATE_RINGBACK
                            sState = "RINGBACK"
                        Case TapiDef.LINECALLSTATE_BUSY
                            sState = "BUSY"
                        Case TapiDef.LINECALLSTATE_CONNECTED
                            sState = "CONNECTED"
                            ' A CONNECTED message whose second parameter is 2 is reported as
                            ' CLEARED.
                            If dwParam2 = 2 Then sState = "CLEARED"
                        Case TapiDef.LINECALLSTATE_PROCEEDING
                            sState = "NETWORK"
                        Case TapiDef.LINECALLSTATE_ONHOLD
                            sState = "HELD"
                        Case TapiDef.LINECALLSTATE_CONFERENCED
                            sState = "CONFERENCED"
                        Case TapiDef.LINECALLSTATE_ONHOLDPENDCONF
                            sState = "HELDXFER"
                            sCause = "Conference"
                        Case TapiDef.LINECALLSTATE_ONHOLDPENDTRANSFER
                            sState = "HELDXFER"
                            sCause = "Consultation"
                        Case TapiDef.LINECALLSTATE_UNKNOWN
                            sState = "Unknown"
                        Case -1
                        Case Else
                            GoTo LineExit
                    End Select

                    ' The device supplies the call details; without them no event is posted.
                    xValues = xDevice.GetCallInfo(htCall)

                    If xValues Is Nothing Then GoTo LineExit

                    If Len(sCause) > 0 Then xValues.Value("Cause") = sCause

                    If gEquipment.m_Debug > 3 Then DiagnosticsOutput("CallInfo:  " & xValues.DebugOutput)

                    Dim sCalled As String = xValues.Value("CalledTel")

                    ' The trunk prefix is stripped: with m_Trunk "9", CalledTel "9123" becomes
                    ' "123". sCalled keeps the original for the check below.
                    If Len(m_Trunk) > 0 AndAlso Left(sCalled, Len(m_Trunk)) = m_Trunk Then
                        xValues.Value("CalledTel") = Mid(sCalled, Len(m_Trunk) + 1)
                    End If

                    ' Dial tone with a number already present is reported as DIALING.
                    If sState = "DIALTONE" And Len(sCalled) > 0 Then
                        sState = "DIALING"
                    End If

                    PostConnectionEvent(sDevice, sDevice & "-" & htCall, sState, xValues)
            End Select
            If xValues.Count = 0 Then GoTo LineExit
        End SyncLock

' Jumping here from inside the SyncLock still releases mrSync, because leaving the block by any
' branch ends the lock.
LineExit:
        If gEquipment.m_Debug > 4 Then
            DiagnosticsOutput(String.Format("LineExit:  htLine={0}, htCall={1}, dwMsg={2}, dwParam1={3}, dwParam2={4}, dwParam3={5}", htLine, htCall, Hex(dwMsg), Hex(dwParam1), Hex(dwParam2), Hex(dwParam3)))
        End If
    End Sub
    Public Sub SetDevState(ByVal sDevice As String, ByVal sState As String)
        On Error GoTo Block0
        GoTo Block1
Block0:
        Common.DealError(Err.Description + " @ SetDevState")
        Resume Next
Block1:

        ' The host is told before the local device objects change.
        PostDeviceEvent("Update", sDevice, New UCClient.dbPacket("", "State=" + sState))

        Dim xDev As CiscoDevice

        For Each xDev In Devices.Values
            If xDev.Address = sDevice Then
                xDev.State = sState
            End If
        Next
    End Sub
    Public Sub RestartDevice_Worker(ByVal state As Object)
        On Error GoTo Block0
        GoTo Block1
Block0:
        Common.DealError(Err.Description + " @ RestartDevice")
        Resume Next
Block1:

        ' state is the device address string.
        Dim sDevice As String = state

        DiagnosticsOutput("Restart-", sDevice)
        PostEquipmentInformation("Device restarting: " & sDevice)

        Dim xDevice As CiscoDevice = GetDevice(sDevice)

        ' RETRY is posted before Close, so the host sees the restart begin.
        PostDeviceEvent("Update", xDevice.Address, New UCClient.dbValues("State=RETRY"))
        xDevice.Close()

        Thread.Sleep(5000)

        ' After the first pause, every call on the device is cleared through the "*" wildcard of
        ' PostConnectionEvent.
        PostConnectionEvent(sDevice, "*", "CLEARED")

        Thread.Sleep(5000)

        ' Runs synchronously on this thread, so a restart takes at least 10 s plus the open.
        Monitor_Worker(xDevice)

        Snapshot_Worker(xDevice)

    End Sub
End Class
