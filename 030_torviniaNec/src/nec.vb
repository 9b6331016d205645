' Holds the short name constant and the ConfigTemp packet that frmConfig reads and replaces.
Option Explicit On
Option Strict On
Public Module NEC
    Public Const TapiShortName As String = "nec"
End Module

Friend Module EquipmentGlobal
    Public ConfigTemp As New UCClient.dbPacket
End Module
