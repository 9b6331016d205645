' Connection adds a Created timestamp to everything it inherits from dbPacket.
Imports UCClient

Public Class Connection
    Inherits dbPacket
    ''' <summary>
    ''' Defaults to DateTime.MinValue until assigned.
    ''' </summary>
    Public Created As DateTime

End Class
