' Extends dbPacket with a Created timestamp for each connection.
Imports UCClient

Public Class Connection
    Inherits dbPacket
    ''' <summary>
    ''' Holds DateTime.MinValue until assigned.
    ''' </summary>
    Public Created As DateTime
End Class
