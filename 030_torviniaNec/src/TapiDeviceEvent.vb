Partial Public Class TapiDevice
    ''' <summary>
    ''' The provider's line callback, handed to TSPI_lineOpen. The message goes on to
    ''' Equipment.LineEvent on the thread pool as six unsigned values, with a call the driver made
    ''' under the provider's handle (GetCallHandle).
    ''' </summary>
    Public Sub LineEvent(ByVal htLine As Integer, ByVal htCall As Integer, ByVal dwMsg As Integer, ByVal dwParam1 As Integer, ByVal dwParam2 As Integer, ByVal dwParam3 As Integer)
        Dim state() As Object = {htLine, GetCallHandle(htCall), dwMsg, dwParam1, dwParam2, dwParam3}
        For I As Integer = 0 To 5
            state(I) = CUInt(state(I) And &HFFFFFFFFL)
        Next
        Threading.ThreadPool.QueueUserWorkItem(AddressOf gEquipment.LineEvent, state)
    End Sub
End Class

Partial Public Module TapiCommon
    ''' <summary>The driver that has connected, set by Equipment.Connect.</summary>
    Public gEquipment As Equipment
End Module
