' Keeps one shared dbPacket, created with the module and reachable program-wide as ConfigTemp.
Imports UCClient

Module EquipmentGlobal
    Public ConfigTemp As New UCClient.dbPacket
End Module
