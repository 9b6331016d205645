Partial Public Module TapiCommon
    ''' <summary>
    ''' The TSPI driver these vendor hooks serve. That generic driver is not in this project (030 and
    ''' 032 hold copies of it with their own hooks built in), so nothing sets it.
    ''' </summary>
    Public gEquipment As Object
End Module
