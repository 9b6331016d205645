' Holds the one shared settings packet that the configuration form reads and replaces.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms

Module EquipmentGlobal

    Public ConfigTemp As New UCClient.dbPacket
    
End Module
