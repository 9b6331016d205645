''' <summary>
''' Database packet that also records when it was created, in Created.
''' </summary>
Public Class Connection
    Inherits UCClient.dbPacket

    Public Created As Date
End Class
