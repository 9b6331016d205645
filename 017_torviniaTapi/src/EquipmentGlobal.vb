''' <summary>
''' Gives code in this assembly one shared dbPacket instance, ConfigTemp.
''' </summary>
Module EquipmentGlobal

    Public ConfigTemp As New UCClient.dbPacket
End Module
