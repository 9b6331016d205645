''' <summary>
''' Holds a single dbPacket instance, created once and shared through this module by all code within
''' the assembly.
''' </summary>
Friend Module EquipmentGlobal
  Public ConfigTemp As New UCClient.dbPacket
End Module
