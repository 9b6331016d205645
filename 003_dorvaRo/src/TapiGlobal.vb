''' <summary>
''' Holds one shared byte buffer; the VB upper bound 1024 gives 1025 elements, indices 0 through
''' 1024.
''' </summary>
Public Module TapiGlobal
    Public m_ShoretelData(1024) As Byte

End Module
