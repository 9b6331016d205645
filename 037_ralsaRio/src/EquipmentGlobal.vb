''' <summary>
''' Holds one dbPacket instance in ConfigTemp, created on first use of the module and shared
''' project-wide.
''' </summary>
Module EquipmentGlobal

    Public ConfigTemp As New UCClient.dbPacket
End Module
