''' <summary>
''' Adds a Created date to the fields a dbPacket carries.
''' </summary>
Public Class Connection
    Inherits UCClient.dbPacket
    Public Created As Date
End Class
