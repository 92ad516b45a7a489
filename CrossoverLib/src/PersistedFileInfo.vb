Option Compare Text
''' <summary>
''' A class that presents the same properties as a FileInfo object but is persistable
''' (can be serialized) and can be compared with a FileInfo object for [in]equality
''' </summary>
''' <remarks></remarks>
<Serializable()> _
Public Class PersistedFileInfo
    Implements IEquatable(Of Object)

    Private _Name As String
    Private _FullName As String
    Private ReadOnly _DirectoryName As String
    Private ReadOnly _LastWriteTimeUtc As DateTime
    Private ReadOnly _Length As Long
    Private ReadOnly MyHash As Integer
    ''' <summary>
    ''' Gets a string filename
    ''' </summary>
    ''' <returns>string without the full path</returns>
    ''' <remarks></remarks>
    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
            ' FullName is rebuilt from the stored directory, which the constructors end with "\".
            ' For example, "C:\Data\" & "a.txt" gives "C:\Data\a.txt".
            _FullName = _DirectoryName & _Name
        End Set
    End Property
    ''' <summary>
    ''' Gets a string filename
    ''' </summary>
    ''' <returns>string with the full path</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property FullName() As String
        Get
            Return _FullName
        End Get
    End Property
    ''' <summary>
    ''' Gets a string DirectoryName
    ''' </summary>
    ''' <returns>string with the full path</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property DirectoryName() As String
        Get
            Return _DirectoryName
        End Get
    End Property
    ''' <summary>
    ''' Gets a DateTime object holding the time the file's last write operation
    ''' in UTC (Zulu Time)
    ''' </summary>
    ''' <returns>DateTime object in UTC (Zulu Time)</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property LastWriteTimeUTC() As DateTime
        Get
            Return _LastWriteTimeUtc
        End Get
    End Property
    ''' <summary>
    ''' Gets a long  object holding the size of the file
    ''' </summary>
    ''' <returns>long files size</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Length() As Long
        Get
            Return _Length
        End Get
    End Property
    ''' <summary>
    ''' Private constructor prevents use from creating an instance
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub New()

    End Sub
    '''<summary>
    ''' Creates an instance of the Class
    ''' </summary>
    ''' <param name="FileName">Full path to the file</param>
    ''' <param name="DirectoryName">Full path directory name to the file</param>
    ''' <param name="LastWriteTimeUTC">DateTime of the last time the file was written (Utc Time)</param>
    ''' <param name="Length">Long length (size) of the file</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal FileName As String, ByVal DirectoryName As String, ByVal LastWriteTimeUTC As DateTime, ByVal Length As Long)
        _Name = FileName
        ' DirectoryName must not be Nothing, since EndsWith is called on it. A backslash is added
        ' only when missing, so "C:\Data" and "C:\Data\" both become "C:\Data\".
        _DirectoryName = DirectoryName & IIf(DirectoryName.EndsWith("\"), "", "\")
        _LastWriteTimeUtc = LastWriteTimeUTC
        _Length = Length
        _FullName = _DirectoryName + _Name
    End Sub
    '''<summary>
    ''' Creates an instance of the Class
    ''' </summary>
    ''' <param name="IOFileInfo">CrossoverLib.PersistedFileInfo to be persisted to Storage</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal IOFileInfo As System.IO.FileInfo)
        _Name = IOFileInfo.Name
        ' Same rule as the other constructor. A file at a drive root already has "C:\" as its
        ' DirectoryName, so no second backslash is added.
        _DirectoryName = IOFileInfo.DirectoryName & IIf(IOFileInfo.DirectoryName.EndsWith("\"), "", "\")
        _LastWriteTimeUtc = IOFileInfo.LastWriteTimeUtc
        _Length = IOFileInfo.Length
        ' This value is taken from the FileInfo rather than composed, unlike in the other
        ' constructor and the Name setter.
        _FullName = IOFileInfo.FullName
    End Sub
    ''' <summary>
    ''' Compares this to a FileInfo object
    ''' </summary>
    ''' <param name="other">FileInfo object to compare this persisted File Info to</param>
    ''' <returns>true if the FileInfo is likely (but not guaranteed) to be the same file</returns>
    ''' <remarks>Does not have precision enough to verify that they file is truly binary the same</remarks>
    Private Function CompareTo(ByVal other As System.IO.FileInfo) As Boolean
        If other Is Nothing Then Return False
        ' Option Compare Text makes this string comparison case-insensitive, so "A.TXT" matches
        ' "a.txt".
        If Not _Name = other.Name Then Return False
        If _Length <> other.Length Then Return False
        ' The stored UTC time is accepted if it equals either the file's UTC or its local write
        ' time, to the tick. Any other difference means not the same.
        If _LastWriteTimeUtc = other.LastWriteTimeUTC OrElse _LastWriteTimeUtc = other.LastWriteTime Then Return True

        Return False
    End Function
    ''' <summary>
    ''' Gets a hashcode based on the FileInfo properties necessary to  
    ''' have enough precision that you are sure the are the same binary file
    ''' </summary>
    ''' <returns>int hashcode</returns>
    ''' <remarks></remarks>
    Public Overrides Function GetHashcode() As Integer
        'include contents by only using fast match - not binary perfect
        'based on Microsoft guideline that says exclusive or will generally produce the best distribution
        Return StringComparer.CurrentCultureIgnoreCase.GetHashCode(_Name) Xor _LastWriteTimeUtc.GetHashCode Xor _Length.GetHashCode
    End Function

    Public Overloads Shared Operator =(ByVal pfi As PersistedFileInfo, ByVal fi As System.IO.FileInfo) As Boolean
        ' The left operand must not be Nothing, because Equals is called on it. Equals passes a
        ' FileInfo on to CompareTo.
        Return pfi.Equals(fi)
    End Operator
    Public Overloads Shared Operator <>(ByVal pfi As PersistedFileInfo, ByVal fi As System.IO.FileInfo) As Boolean
        Return Not pfi.Equals(fi)
    End Operator
    Public Overloads Shared Operator =(ByVal fi As System.IO.FileInfo, ByVal pfi As PersistedFileInfo) As Boolean
        ' This gives the same result as pfi.Equals(fi), since Equals forwards a FileInfo to
        ' CompareTo, and it gives False when fi is Nothing.
        Return pfi.CompareTo(fi)
    End Operator
    Public Overloads Shared Operator <>(ByVal fi As System.IO.FileInfo, ByVal pfi As PersistedFileInfo) As Boolean
        Return Not pfi.Equals(fi)
    End Operator
    Public Overloads Shared Operator =(ByVal pfi1 As PersistedFileInfo, ByVal pfi2 As PersistedFileInfo) As Boolean
        Return pfi1.Equals(pfi2)
    End Operator
    Public Overloads Shared Operator <>(ByVal pfi1 As PersistedFileInfo, ByVal pfi2 As PersistedFileInfo) As Boolean
        Return Not pfi1.Equals(pfi2)
    End Operator
    ''' <summary>
    ''' Compares this class with another object of arbitrary type
    ''' </summary>
    ''' <param name="other">another instance of a PersistedFileInfo class</param>
    ''' <returns>bool is equal</returns>
    ''' <remarks></remarks>
    Public Overloads NotOverridable Overrides Function Equals(ByVal other As Object) As Boolean Implements IEquatable(Of Object).Equals
        Dim PFI As PersistedFileInfo
        Dim FI As System.IO.FileInfo
        PFI = TryCast(other, PersistedFileInfo)
        ' Anything that is neither a PersistedFileInfo nor a FileInfo, Nothing included, falls
        ' through to False.
        If PFI Is Nothing Then
            FI = TryCast(other, System.IO.FileInfo)
            If FI IsNot Nothing Then _
                Return (CompareTo(FI))
        Else
            ' Equality uses name, length and UTC write time only. DirectoryName and FullName are
            ' ignored, so the same file in two folders compares equal. The name test is
            ' case-insensitive under Option Compare Text.
            Return _Name = PFI.Name AndAlso _Length = PFI.Length AndAlso _LastWriteTimeUtc = PFI.LastWriteTimeUTC
        End If
        Return False
    End Function

End Class
