''' <summary>
''' Adds a public Created timestamp field to everything Connection inherits from UCClient.dbPacket.
''' </summary>
Public Class Connection
    Inherits UCClient.dbPacket
    Public Created As DateTime
End Class
