' Keeps one dbPacket, created once and shared project-wide through the module.
Imports UCClient
Module EquipmentGlobal
    Public ConfigTemp As New dbPacket
End Module
