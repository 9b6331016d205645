' Passes Mitai callbacks to the shared gEquipment: comms errors are posted as text, and events go
' to ProcessEvent.
Option Explicit On

Module modMitel
    Public gEquipment As Equipment
    Public gAddrCommsErrorProc As Mitai.CommsErrorProc_Delegate = AddressOf CommsErrorProc
    Public gAddrEventProc1 As Mitai.EventProc_Delegate = AddressOf EventProc1
    Public Sub CommsErrorProc(ByVal hPBX As Integer, ByVal iReason As Integer)
        gEquipment.PostEquipmentInformation("Comms Error: " & hPBX & ", Reason: " & iReason)
    End Sub

    Public Sub EventProc1(ByRef pEvent As Mitai.mtEvent, ByVal iNotUsed As Integer)
        On Error GoTo Err_Hand
        ' Events that arrive before gEquipment is set are dropped.
        If gEquipment Is Nothing Then Exit Sub
        gEquipment.ProcessEvent(pEvent)
        Exit Sub
Err_Hand:
        ' Errors are reported here, then Resume Next continues at Exit Sub, so no error leaves the
        ' callback.
        DealError(Err.Description & " @ EventProc")
        Resume Next
    End Sub

End Module
