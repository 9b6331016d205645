''' <summary>
''' Extends UCClient.dbPacket with a Created timestamp, left at DateTime's default until assigned.
''' </summary>
Public Class Connection
    Inherits UCClient.dbPacket
    Public Created As DateTime
End Class
