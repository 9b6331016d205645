''' <summary>
''' Joins the version constants with dots into a short or a full version string.
''' </summary>
Public Module modVersion
    ''' <summary>
    ''' This constant already holds two dotted parts, so GetVersion returns "2.6.12".
    ''' </summary>
    Public Const Major As String = "2.6"
    Public Const Minor As Integer = 12
    Public Const Revision As Integer = 17148

    Public Function GetVersion() As String
        Return (Major & "." & Minor)
    End Function

    Public Function GetVersionFull() As String
        Return (Major & "." & Minor & "." & Revision)
    End Function
End Module
