Imports System.Runtime.Serialization

''' <summary>
''' Lets a catalog file (.xov) name only the types that the catalogs are made of: this library's
''' own, plain values, and the collections and comparers that the catalogs hold
''' </summary>
Friend Class CatalogBinder
    Inherits SerializationBinder

    Private Shared ReadOnly Containers() As String = {"System.Collections.Generic.Dictionary`2", "System.Collections.Generic.KeyValuePair`2",
        "System.Collections.Generic.List`1", "System.Collections.Generic.SortedList`2", "System.Collections.Generic.GenericComparer`1",
        "System.CultureAwareComparer"}

    Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
        Dim Found As Type = Type.GetType(typeName & ", " & assemblyName)
        If Found Is Nothing OrElse Not IsCatalogType(Found) Then
            Throw New SerializationException("the type '" & typeName & "' is not part of a catalog")
        End If
        Return Found
    End Function

    Private Shared Function IsCatalogType(ByVal Candidate As Type) As Boolean
        If Candidate.IsArray Then Return IsCatalogType(Candidate.GetElementType)
        If Candidate.Assembly Is GetType(CatalogBinder).Assembly OrElse Candidate.IsPrimitive OrElse Candidate.IsEnum _
            OrElse Candidate Is GetType(String) OrElse Candidate Is GetType(DateTime) OrElse Candidate.Namespace = "System.Globalization" Then Return True
        If Not Containers.Contains(If(Candidate.IsGenericType, Candidate.GetGenericTypeDefinition, Candidate).FullName) Then Return False
        Return Candidate.GetGenericArguments.All(AddressOf IsCatalogType)
    End Function
End Class
