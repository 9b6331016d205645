Partial Public Class Equipment
#Region "Interface"
	''' <summary>Event/Message triggered by the equipment</summary>
	''' <param name="obj">Triggered event/message</param>
	Event EquipmentEvent(ByVal obj As UCClient.dbPacket) Implements UCClient.Interfaces.IEquipment.EquipmentEvent

#End Region

End Class
