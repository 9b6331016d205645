''' <summary>
''' Holds module constants: Tapi short name "lg" and extension version 0.
''' </summary>
Module LG
    Public Const TapiShortName As String = "lg"
    Public Const TapiExtVersion As Integer = 0
End Module
