' Holds one module-level dbPacket, ConfigTemp, shared by all code in the project.
Imports UCClient

Module EquipmentGlobal
    ''' <summary>
    ''' Created once on first use of the module, so every caller sees the same instance.
    ''' </summary>
    Public ConfigTemp As New dbPacket

End Module
