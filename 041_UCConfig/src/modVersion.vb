''' <summary>
''' Builds dotted version strings from the constants below, such as 2.6.12 and 2.6.12.17148.
''' </summary>
Public Module modVersion

	Public Const Major = "2.6"
	Public Const Minor = 12
	Public Const Revision = 17148

	Public Function GetVersion() As String
		Return String.Concat("2.6.", Minor)
	End Function

	Public Function GetVersionFull() As String
		' String.Concat turns the numeric constants into text before joining the parts.
		Return String.Concat("2.6.", Minor, ".", Revision)
	End Function

End Module
