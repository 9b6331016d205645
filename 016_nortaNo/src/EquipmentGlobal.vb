''' <summary>
''' Holds one program-wide dbPacket instance in ConfigTemp, created when the module first
''' initializes.
''' </summary>
Module EquipmentGlobal
    Public ConfigTemp As New UCClient.dbPacket

End Module
