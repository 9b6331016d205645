''' <summary>
''' Adds a public Created DateTime to dbPacket; until assigned it holds the default DateTime value.
''' </summary>
Public Class Connection
    Inherits UCClient.dbPacket
    Public Created As DateTime
End Class
