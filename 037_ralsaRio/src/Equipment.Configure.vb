' Hands the given configuration to frmConfig through ConfigTemp, shows the dialog modally, and
' returns whatever ConfigTemp holds afterwards as a SUCCESS result.
Imports UCClient
Imports Microsoft.VisualBasic

Partial Public Class Equipment

    Public Function Configure(ByVal Config As dbPacket) As dbResult Implements Interfaces.IEquipment.Configure
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ Configure") : Resume Next
L1:
        Dim frm As New frmConfig
        ConfigTemp = Config
        frm.ShowDialog()
        frm.Dispose()
        Configure = New dbResult("SUCCESS", ConfigTemp)
    End Function

End Class
