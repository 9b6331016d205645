' Keeps one program-wide dbPacket instance that is reachable from anywhere in the project.
Imports UCClient

Module EquipmentGlobal
    ''' <summary>
    ''' Created once, when the module is first used, so every caller shares this same object.
    ''' </summary>
    Public ConfigTemp As New dbPacket
End Module
