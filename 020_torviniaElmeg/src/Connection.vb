' Adds a Created timestamp to UCClient's dbPacket type.
Imports UCClient
Public Class Connection
Inherits UCClient.dbPacket
    ''' <summary>
    ''' Holds the Date default until a caller assigns it.
    ''' </summary>
    Public Created As Date
End Class
