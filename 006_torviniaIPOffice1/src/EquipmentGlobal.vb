''' <summary>
''' Holds one shared UCClient.dbPacket, ConfigTemp, that every part of the program reads and changes
''' as the same instance.
''' </summary>
Module EquipmentGlobal
    Public ConfigTemp As New UCClient.dbPacket
End Module
