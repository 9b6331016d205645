Imports System.Security
Module EquipmentGlobal
    ''' <summary>
    ''' One shared instance, created once and reachable from any code.
    ''' </summary>
    Public ConfigTemp As New UCClient.dbPacket
End Module

Public Class Connection
    Inherits UCClient.dbPacket
    ''' <summary>
    ''' Stays at the default Date value unless set elsewhere.
    ''' </summary>
    Public Created As Date
End Class
