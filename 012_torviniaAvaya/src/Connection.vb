' Extends the UCClient dbPacket type with a Created timestamp for each connection.
Imports UCClient

Public Class Connection
    Inherits dbPacket

    ''' <summary>
    ''' Holds DateTime.MinValue until a caller assigns it.
    ''' </summary>
    Public Created As DateTime
End Class
