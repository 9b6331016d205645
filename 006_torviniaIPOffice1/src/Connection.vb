''' <summary>
''' Adds a Created DateTime field to UCClient.dbPacket; it holds DateTime's default value until code
''' assigns it.
''' </summary>
Public Class Connection
    Inherits UCClient.dbPacket

    Public Created As DateTime

End Class
