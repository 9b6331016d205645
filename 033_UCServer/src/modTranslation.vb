''' <summary>
''' Holds a program-wide pool of Translation objects, keyed by string.
''' </summary>
Module modTranslation
    Public trPool As New Generic.Dictionary(Of String, Translation)

End Module
