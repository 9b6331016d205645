Public Module TapiGlobal
   ''' <summary>
   ''' Upper bound 1024 gives 1025 bytes, indexes 0 to 1024, shared program-wide.
   ''' </summary>
   Public m_ShoretelData(1024) As Byte
End Module
