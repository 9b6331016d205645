''' <summary>
''' Holds one shared byte array of 1025 elements, indices 0 to 1024, in a module-wide field.
''' </summary>
Public Module TapiGlobal

    Public m_ShoretelData(1024) As Byte

End Module
