''' <summary>
''' Module-level storage exposing one public byte buffer to the whole project.
''' </summary>
Public Module TapiGlobal

    ''' <summary>
    ''' Upper bound 1024 means 1025 bytes, indexed 0 through 1024.
    ''' </summary>
    Public m_ShoretelData(1024) As Byte
End Module
