Partial Public Class CiscoDevice
    ''' <summary>
    ''' The provider's line callback, handed to TSPI_lineOpen. The message goes on to
    ''' Equipment.LineEvent on the thread pool as six values, with a call the driver made under the
    ''' provider's handle (GetCallHandle). The consultation call of a transfer that reaches dial tone
    ''' while a destination waits (m_XferDest) dials it, once: a blind transfer's "X" then completes it.
    ''' </summary>
    Public Sub LineEvent(ByVal htLine As Integer, ByVal htCall As Integer, ByVal dwMsg As Integer, ByVal dwParam1 As Integer, ByVal dwParam2 As Integer, ByVal dwParam3 As Integer)
        htCall = GetCallHandle(htCall)
        If dwMsg = TapiDef.LINE_CALLSTATE AndAlso dwParam1 = TapiDef.LINECALLSTATE_DIALTONE AndAlso htCall = m_ConsultCall AndAlso Len(m_XferDest) > 0 Then
            Threading.ThreadPool.QueueUserWorkItem(AddressOf ConnectionCommandDelay, New dbPacket("Packet", "Command=Dial,Delay=1,Connection=" & Address & "-" & m_ConsultCall & ",Consultation=" & Address & "-" & m_MakeCall & ",Destination=" & m_XferDest))
            m_ConsultCall = 0 : m_MakeCall = 0 : m_XferDest = ""
        End If
        Threading.ThreadPool.QueueUserWorkItem(AddressOf gEquipment.LineEvent, New Object() {htLine, htCall, dwMsg, dwParam1, dwParam2, dwParam3})
    End Sub
End Class

Partial Public Module TapiCommon
    ''' <summary>The driver that has connected, set by Equipment.Connect.</summary>
    Public gEquipment As Equipment
End Module
