' Declares one module-wide dbPacket instance, plus Connection, a dbPacket subclass with a Created
' timestamp.
Option Explicit On
Module EquipmentGlobal
    Public ConfigTemp As New UCClient.dbPacket
End Module
Public Class Connection
    Inherits UCClient.dbPacket
    Public Created As DateTime
End Class
