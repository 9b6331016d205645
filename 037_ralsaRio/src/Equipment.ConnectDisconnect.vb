' Opens and closes the application's registration with the telephony library. Connect marks the
' start by setting gAppId to -1 and moves the blocking work to a thread-pool worker. The worker
' sets the server address, installs the event handler, registers the application and its services,
' and reports CONNECTED or DISCONNECTED as equipment events. Disconnect removes the handler and
' deregisters.
Imports UCClient
Imports System.Threading
Imports Microsoft.VisualBasic

Partial Public Class Equipment

    Public Function Connect() As dbResult Implements Interfaces.IEquipment.Connect
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ Connect") : Resume Next
L1:
        m_ClearDelay = m_Config.Value("ClearDelay", 1000)
        m_ConnectedDigits = IsTrue(m_Config.Value("ConnectedDigits", "0"))
        If gAppId <> 0 Then Return New dbResult("FAILURE", "NOTREADY")
        ' While -1, further Connect calls return NOTREADY, but commands pass the NOSESSION check.
        gAppId = -1
        Dim CurrentProcess As System.Diagnostics.Process = System.Diagnostics.Process.GetCurrentProcess()
        ' Restricts the whole process to the first processor.
        CurrentProcess.ProcessorAffinity = 1
        ThreadPool.QueueUserWorkItem(AddressOf Connect_Worker, Nothing)
        Return New dbResult("PENDING")
    End Function

    Public Sub Connect_Worker(ByVal state As Object)
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ Connect_Worker") : Resume Next
L1:
        Dim i As Integer
        Dim IpAddressBytes(15) As Byte
        Dim sIp As String = m_Config.Value("Ip", "")
        Dim Config As New dbPacket
        i = 0

        PostEquipmentInformation("Connecting to " & sIp)
        If Len(sIp) > 0 Then
            ' Copies the address text one character per byte and ends it with a 0 byte. A
            ' nine-character address fills bytes 0 to 8 and puts 0 in byte 9. The first byte is
            ' then passed to the library.
            While Len(sIp) > 0
                IpAddressBytes(i) = AscW(sIp)
                sIp = Mid(sIp, 2)
                i += 1
            End While
            IpAddressBytes(i) = 0
            CteApi.mlSetIpcNetworkAddress(IpAddressBytes(0))
        End If
        Dim Rc As Short

        ' Register event handler for all event classes
        Rc = CteApi.mlOnEventMsg(&HFF, gEventMsgHandler)
        Rc = CteApi.mbRegisterApplication(0, "UC Server", gAppId)
        If Rc = 0 Then
            Dim sBuffer As String = Space(1000)
            Rc = CteApi.mbQueryServerVersion(sBuffer, 1000)
            PostEquipmentInformation("Version: " & ZTrim(sBuffer))

            PostEquipmentInformation("Registering services")
            ' Success depends only on service 4; the codes from the later registrations do not
            ' change the outcome.
            Rc = CteApi.mbRegisterService(4)
            If Rc = 0 Then
                Rc = CteApi.mbRegisterService(1)
                Rc = CteApi.mbRegisterService(7)
                Rc = CteApi.mbRegisterService(3)

                ' Capabilities
                Rc = CteApi.mbRegisterService(5)

                PostEquipmentInformation("Connection completed")
                PostEquipmentState("CONNECTED")
                Exit Sub
            End If
        End If

        ' Reached when application registration or service 4 fails; Rc holds that failure code.
        PostEquipmentInformation("Error: " & CteApi.cteGetText("Failure", Rc))
        PostEquipmentState("DISCONNECTED")
    End Sub

    Public Function Disconnect() As dbResult Implements Interfaces.IEquipment.Disconnect
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ Disconnect") : Resume Next
L1:
        CteApi.mlOnEventMsg(&HFF, 0)
        ' A gAppId of -1, left by a Connect still in progress, is not deregistered.
        If gAppId > 0 Then
            CteApi.mbDeregisterApplication(gAppId)
            gAppId = 0
        End If
        Disconnect = New dbResult("SUCCESS")
    End Function

End Class
