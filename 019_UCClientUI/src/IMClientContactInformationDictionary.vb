' Presents an Integer-keyed dictionary to the Office UC interop layer as a dictionary keyed by
' ContactInformationType, converting keys between the enum and Integer at each interface member.
' GetKeyAt, GetValueAt and the Keys and Values arrays all follow the dictionary's own enumeration
' order, so the same index gives a matching key and value.
Imports Microsoft.Office.Uc

Friend Class IMClientContactInformationDictionary
    Inherits Dictionary(Of Integer, Object)
    Implements ContactInformationDictionary
    ''' <summary>
    ''' Walks the keys, counting _index down, and returns the key reached at zero. A negative index
    ''' returns the first key, and an index at or past Count falls through to -1.
    ''' </summary>
    Public Function GetKeyAt(ByVal _index As Integer) As Microsoft.Office.Uc.ContactInformationType Implements Microsoft.Office.Uc.IContactInformationDictionary.GetKeyAt
        For Each ci As Integer In Keys
            If _index <= 0 Then Return ci
            _index -= 1
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Does the same walk over the values; an index past the end yields Nothing rather than
    ''' throwing.
    ''' </summary>
    Public Function GetValueAt(ByVal _index As Integer) As Object Implements Microsoft.Office.Uc.IContactInformationDictionary.GetValueAt
        For Each inf As Object In MyBase.Values
            If _index <= 0 Then Return inf
            _index -= 1
        Next
        Return Nothing
    End Function

    ReadOnly Property Keys() As Microsoft.Office.Uc.ContactInformationType() Implements Microsoft.Office.Uc.IContactInformationDictionary.Keys
        Get
            ' The array is sized with Count - 1 as its upper bound, so three entries give indexes
            ' 0 to 2 and an empty dictionary gives an empty array.
            Dim m_Result(Count - 1) As ContactInformationType
            Dim idx As Integer
            For Each ci As Integer In MyBase.Keys
                m_Result(idx) = CType(ci, ContactInformationType)
                idx += 1
            Next
            Return m_Result
        End Get
    End Property

    ReadOnly Property Values() As Object() Implements Microsoft.Office.Uc.IContactInformationDictionary.Values
        Get
            Dim m_Result(MyBase.Count - 1) As Object
            Dim idx As Integer
            For Each inf As Object In MyBase.Values
                m_Result(idx) = inf
                idx += 1
            Next
            Return m_Result
        End Get
    End Property

    Public Function ContainsKey(ByVal _key As Microsoft.Office.Uc.ContactInformationType) As Boolean Implements Microsoft.Office.Uc.IContactInformationDictionary.ContainsKey
        Return MyBase.ContainsKey(CType(_key, Integer))
    End Function

    ReadOnly Property Count() As Integer Implements Microsoft.Office.Uc.IContactInformationDictionary.Count
        Get
            Return MyBase.Count
        End Get
    End Property

    ''' <summary>
    ''' A missing key throws, as the base Dictionary indexer does; TryGetValue is the path that does
    ''' not throw.
    ''' </summary>
    Public ReadOnly Property Item(ByVal _key As ContactInformationType) As Object Implements IContactInformationDictionary.Item
        Get
            Return MyBase.Item(_key)
        End Get
    End Property

    Public Function TryGetValue(ByVal _key As Microsoft.Office.Uc.ContactInformationType, ByRef _value As Object) As Boolean Implements Microsoft.Office.Uc.IContactInformationDictionary.TryGetValue
        Return MyBase.TryGetValue(CType(_key, Integer), _value)
    End Function
End Class
