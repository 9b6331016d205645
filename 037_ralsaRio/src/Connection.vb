' Adds a public Created timestamp to dbPacket; it stays DateTime.MinValue until code assigns it.
Imports UCClient

Public Class Connection
    Inherits dbPacket

    Public Created As DateTime

End Class
