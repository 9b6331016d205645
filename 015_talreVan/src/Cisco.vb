''' <summary>
''' Holds two fixed values for other code: the short name "ci" and extension version 0.
''' </summary>
Module Cisco
	Public Const TapiShortName As String = "ci"
    Public Const TapiExtVersion As Integer = 0
End Module
