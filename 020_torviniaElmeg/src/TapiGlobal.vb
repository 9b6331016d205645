''' <summary>
''' Shoretel的GLOBAL属性定义
''' </summary>
Public Module TapiGlobal
    '  回呼数据数组  
    Public m_ShoretelData(1024) As Byte

End Module
