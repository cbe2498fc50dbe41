''' <summary>
''' Dictionary whose keys match only when they are the same object. RuntimeHelpers.GetHashCode and
''' ReferenceEquals ignore any overridden Equals or GetHashCode, so two equal but distinct keys stay
''' separate entries.
''' </summary>
Friend Class ObjectDictionary(Of TKey As Class, TValue)
    Inherits Dictionary(Of TKey, TValue)
    Private Class RefComparer(Of T)
        Implements IEqualityComparer(Of T)
        Public Overloads Function Equals(x As T, y As T) As Boolean Implements IEqualityComparer(Of T).Equals
            Return ReferenceEquals(x, y)
        End Function

        Public Overloads Function GetHashCode(obj As T) As Integer Implements IEqualityComparer(Of T).GetHashCode
            Return Runtime.CompilerServices.RuntimeHelpers.GetHashCode(obj)
        End Function
    End Class
    Public Sub New()
        MyBase.New(New RefComparer(Of TKey))
        Dim notused As New Dictionary(Of TKey, TValue)
    End Sub
    Public Sub New(dictionary As IDictionary(Of TKey, TValue))
        ' Copies the entries of another dictionary, then compares keys by reference from that
        ' point on.
        MyBase.New(dictionary, New RefComparer(Of TKey))
    End Sub

End Class
