' Accepts only the DND and FORWARD features and passes the packet unchanged to ConnectionCommand,
' where CteCommand's FEATURE case handles it; anything else is COMMANDNOTSUPPORTED.
Imports UCClient
Imports Microsoft.VisualBasic

Partial Public Class Equipment

    Public Function FeatureCommand(ByVal Packet As dbPacket) As dbResult Implements Interfaces.IEquipment.FeatureCommand
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ FeatureCommand") : Resume Next
L1:
        Select Case UCase(Packet.Value("Feature"))
            Case "DND", "FORWARD" : Return ConnectionCommand(Packet)
            Case Else : Return New dbResult("FAILURE", "COMMANDNOTSUPPORTED")
        End Select
    End Function

End Class
