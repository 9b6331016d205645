' Holds one dbPacket instance, created once and shared by all code in the assembly.
Imports UCClient

Module EquipmentGlobal
    Public ConfigTemp As New dbPacket
End Module
