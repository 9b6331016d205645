' Derives from dbPacket and adds a Created date, which stays Date.MinValue until a caller assigns
' it.
Imports UCClient

Public Class Connection
    Inherits dbPacket
    Public Created As Date
End Class
