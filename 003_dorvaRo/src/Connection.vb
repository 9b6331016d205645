''' <summary>
''' Extends dbPacket with a public Created timestamp; the empty constructor leaves it at DateTime's
''' default until a caller assigns it.
''' </summary>
Public Class Connection
  Inherits UCClient.dbPacket

  Public Created As DateTime

  Public Sub New()
  End Sub
End Class
