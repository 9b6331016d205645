''' <summary>
''' Enumerates an empty sequence: MoveNext always returns False, so a For Each over it runs zero
''' times.
''' </summary>
Class MyEnumerator
    Implements IEnumerator

    Public ReadOnly Property Current() As Object Implements IEnumerator.Current
        Get
            Return Nothing
        End Get
    End Property

    Function MoveNext() As Boolean Implements IEnumerator.MoveNext
        Return False
    End Function

    Sub Reset() Implements IEnumerator.Reset
    End Sub
End Class
