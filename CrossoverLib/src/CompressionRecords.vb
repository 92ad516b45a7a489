''' <summary>
''' Holds a list of files from a compressed folder
''' </summary>
''' <remarks></remarks>
<Serializable()> _
Public Class CompressionRecords
    Private _Records As Dictionary(Of String, CrossoverLib.FileRecord)
    Private _DestBasePath As String
    Private _FileIndex As List(Of Integer)
    ''' <summary>
    ''' Creates an instance of hashset data for files in a compression source folder or file.
    ''' </summary>
    ''' <remarks>Creates and holds data reqarding files in the source.</remarks>
    Public Sub New(ByVal NewDestBasePath As String)
        ' Keys compare case-insensitively, so two paths that differ only in letter case address
        ' one record, and the later AddRecord replaces the earlier one.
        _Records = New Dictionary(Of String, FileRecord)(StringComparer.InvariantCultureIgnoreCase)
        _DestBasePath = NewDestBasePath
        _FileIndex = New List(Of Integer)
    End Sub
    ''' <summary>
    ''' Gets the name of uncompressed folder name written to the destination folder.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property DestBasePath() As String
        Get
            Return _DestBasePath
        End Get
    End Property
    '''<summary>
    ''' Sorted collection of file index elements from a CabLib.info object
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property FileIndexArray() As Integer()
        Get
            ' The sort is in place on every read, so the array is always ascending; ToArray hands
            ' out a copy of the index list.
            _FileIndex.Sort()
            Return _FileIndex.ToArray
        End Get
    End Property
    ''' <summary>
    ''' Gets a collection of FileRecord objects keyed by full path.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Records() As Dictionary(Of String, CrossoverLib.FileRecord)
        Get
            Return _Records
        End Get
    End Property
    ''' <summary>
    ''' Clears all elements from FileRecords collection.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Clear()
        _Records.Clear()
        _FileIndex.Clear()
    End Sub
    ''' <summary>
    ''' Adds a FileRecord element to the Records collection.
    ''' </summary>
    ''' <param name="Key">Full path to the uncompressed file</param>
    ''' <param name="Record">FileRecord instance</param>
    ''' <remarks></remarks>
    Public Sub AddRecord(ByVal Key As String, ByVal Record As FileRecord)
        Dim ExistingIndex As Integer
        Dim Record2 As FileRecord = Nothing
        ' A repeated key replaces the old record. The old container index leaves the index list
        ' first, so the list keeps one entry per record.
        If _Records.TryGetValue(Key, Record2) Then
            ExistingIndex = _Records(Key).IndexInContainer
            If ExistingIndex <> -1 Then _FileIndex.Remove(ExistingIndex)
            _Records.Remove(Key)
        End If
        _Records.Add(Key, Record)
        ' -1 means the record has no index in the container; such records stay in Records but
        ' never appear in FileIndexArray.
        If Record.IndexInContainer <> -1 Then _FileIndex.Add(Record.IndexInContainer)
    End Sub
End Class
