''' <summary>
''' Holds one UCClient.dbPacket instance, ConfigTemp, shared across the assembly and created when
''' the module is first used.
''' </summary>
Module EquipmentGlobal
#Region "Global settings"
    Public ConfigTemp As New UCClient.dbPacket
#End Region

#Region "Global procedures"

#End Region

End Module
