''' <summary>
''' Holds one UCClient.dbPacket instance, ConfigTemp, created once and shared by all code in the
''' assembly.
''' </summary>
Module EquipmentGlobal
    Public ConfigTemp As New UCClient.dbPacket
End Module
