' Declares a dbPacket subtype carrying a creation time, plus one shared module-level dbPacket.
Imports UCClient

Public Class Connection
    Inherits dbPacket
    Public Created As DateTime
End Class

Module EquipmentGlobal

    Public ConfigTemp As New dbPacket

End Module
