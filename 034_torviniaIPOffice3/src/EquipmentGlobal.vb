' Holds one module-wide dbPacket, ConfigTemp, which every part of the program reads and changes as
' the same instance.
Imports UCClient

Module EquipmentGlobal

    Public ConfigTemp As New dbPacket

End Module
