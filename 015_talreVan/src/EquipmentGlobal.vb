' Makes one dbPacket, ConfigTemp, available module-wide to all code in the project.
Imports UCClient

Module EquipmentGlobal
#Region "Public Const"
    ''' <summary>
    ''' A single shared instance, so changes made through it are seen by every caller.
    ''' </summary>
    Public ConfigTemp As New dbPacket
#End Region
End Module
