' Adds a Created date to dbPacket; nothing here sets it, so it holds Date's default until
' assigned.
Imports UCClient

Public Class Connection
    Inherits dbPacket

    Public Created As Date
End Class
