''' <summary>
''' Builds dotted version strings by appending the Minor and Revision constants, converted with
''' CStr, to a fixed "2.6." prefix.
''' </summary>
Public Module modVersion

    Public Const Major As String = "2.6"
    Public Const Minor As Integer = 12
    Public Const Revision As Integer = 17148

    Public Function GetVersion() As String
        GetVersion = "2.6." + CStr(Minor)
    End Function
    ''' <summary>
    ''' Adds Revision as a fourth part, so the current constants give "2.6.12.17148".
    ''' </summary>
    Public Function GetVersionFull() As String
        GetVersionFull = "2.6." + CStr(Minor) + "." + CStr(Revision)
    End Function

End Module
