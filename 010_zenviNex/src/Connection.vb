''' <summary>
''' Adds a public Created date to UCClient.dbPacket, which stays at the Date default until a caller
''' assigns it.
''' </summary>
Public Class Connection
    Inherits UCClient.dbPacket
#Region "External properties"
#End Region

#Region "External procedures"
#End Region

#Region "Declarations"
    Public Created As Date
#End Region

#Region "Constructor"
#End Region

#Region "Public procedures"
#End Region

End Class
