''' <summary>
''' Extends the UCClient dbPacket type with a Created date and time.
''' </summary>
Public Class Connection
    Inherits UCClient.dbPacket
    Public Created As DateTime


End Class
