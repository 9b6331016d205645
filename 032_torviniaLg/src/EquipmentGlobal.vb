' Shared dbPacket that frmConfig reads on load and replaces on OK.
Imports UCClient

Module EquipmentGlobal

    Public ConfigTemp As New dbPacket

End Module
