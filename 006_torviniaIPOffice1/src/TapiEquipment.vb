''' <summary>
''' Shared module state, including the device entity list that TapiInit searches.
''' </summary>
Module TapiEquipment

    Public m_EntDevices As UCClient.Entities
    Public bLongLookup As Boolean = False
    Public m_LongLookup As New UCClient.dbPacket

End Module
