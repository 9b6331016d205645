' Extends dbPacket with a Created date kept alongside the packet's values.
Imports UCClient

Public Class Connection

    Inherits dbPacket

    Public Created As Date

End Class
