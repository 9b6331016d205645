''' <summary>
''' Holds a single program-wide UCClient.dbPacket, ConfigTemp, shared by every caller.
''' </summary>
Module EquipmentGlobal
    Public ConfigTemp As New UCClient.dbPacket
End Module
