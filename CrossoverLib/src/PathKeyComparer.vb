''' <summary>
''' Compares path keys ignoring case, with "\" and "/" taken as the same separator, so names
''' composed with "\" find those handed back by the file system
''' </summary>
<Serializable()> _
Public Class PathKeyComparer
    Implements IEqualityComparer(Of String), IComparer(Of String)

    Private Shared Function Normalize(ByVal Path As String) As String
        Return Path.Replace("/", "\")
    End Function

    Public Function Compare(ByVal x As String, ByVal y As String) As Integer Implements IComparer(Of String).Compare
        Return StringComparer.InvariantCultureIgnoreCase.Compare(Normalize(x), Normalize(y))
    End Function

    Public Overloads Function Equals(ByVal x As String, ByVal y As String) As Boolean Implements IEqualityComparer(Of String).Equals
        Return StringComparer.InvariantCultureIgnoreCase.Equals(Normalize(x), Normalize(y))
    End Function

    Public Overloads Function GetHashCode(ByVal obj As String) As Integer Implements IEqualityComparer(Of String).GetHashCode
        Return StringComparer.InvariantCultureIgnoreCase.GetHashCode(Normalize(obj))
    End Function
End Class
