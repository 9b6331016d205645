''' <summary>
''' Extends dbPacket with a Created date, which stays at its default until set.
''' </summary>
Public Class Connection
    Inherits UCClient.dbPacket
    Public Created As Date
End Class
