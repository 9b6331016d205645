''' <summary>
''' Holds an id with short and full names. ToString gives the short name, a tab, then the full name.
''' </summary>
Friend Class IdName
	Public Id As String
	Public ShortName As String
	Public Name As String

	Public Sub New(_Id As String, _ShortName As String, _Name As String)
		Id = _Id
		ShortName = _ShortName
		Name = _Name
	End Sub

	Public Overrides Function ToString() As String
		Return ShortName & vbTab & Name
	End Function
End Class
