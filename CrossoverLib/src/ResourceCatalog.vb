Option Compare Text

Imports System.IO
Imports System.Xml
Imports System.Xml.XPath
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Text

''' <summary>
''' Fully defines a single resource file.
''' </summary>
''' <remarks></remarks>
<Serializable()> _
Public Class FileRecord

    ''' <summary>
    ''' The backing field is declared as String, so the stored index is converted back to Integer
    ''' when read. The short constructor stores -1 here.
    ''' </summary>
    Public ReadOnly Property IndexInContainer() As Integer
        Get
            Return Me._ContainerIndex
        End Get
    End Property

    ''' <summary>
    ''' This can differ from the name given to the constructor, because SetFlags strips a "!~Del" or
    ''' "!~Delete" marker from the name before it is stored.
    ''' </summary>
    Public ReadOnly Property FileName() As String
        Get
            Return Me._fi.Name
        End Get
    End Property

    ''' <summary>
    ''' The length is zero for directories, and for records built by the short constructor when the
    ''' source file did not exist.
    ''' </summary>
    Public ReadOnly Property FileLengthBytes() As Long
        Get
            Return Me._fi.Length
        End Get
    End Property

    ''' <summary>
    ''' The date is DateTime.MinValue in the same cases where the length is zero.
    ''' FileRecord.CompareTo checks this date before the length.
    ''' </summary>
    Public ReadOnly Property FileDateUTC() As DateTime
        Get
            Return Me._fi.LastWriteTimeUTC
        End Get
    End Property

    ''' <summary>
    ''' For a contained record, the result is the source folder text followed directly by the
    ''' container file name. That names the archive holding the file rather than the file itself.
    ''' Otherwise it is the file's own full path.
    ''' </summary>
    Public ReadOnly Property SourceFullPath() As String
        Get
            If Me._IsContained Then
                Return Me._fi.DirectoryName & Me._ContainerFileName
            End If
            Return Me._fi.FullName
        End Get
    End Property

    Public ReadOnly Property SourceFolderPath() As String
        Get
            Return Me._fi.DirectoryName
        End Get
    End Property

    ''' <summary>
    ''' This is plain concatenation, so the destination folder must already end in a separator; Fill
    ''' appends "\" when it is missing. For example, "C:\Out\" and "a.txt" give "C:\Out\a.txt". The
    ''' same form is used as the key in ResourceCatalog.DestinationKeys.
    ''' </summary>
    Public ReadOnly Property DestFullPath() As String
        Get
            Return Me._DestFolderPath & Me._fi.Name
        End Get
    End Property


    Public ReadOnly Property DestFolderPath() As String
        Get
            Return Me._DestFolderPath
        End Get
    End Property


    ''' <summary>
    ''' The full constructor gives the destination folder with the CompressedPath suffix cut off.
    ''' The short constructor gives the destination folder unchanged.
    ''' </summary>
    Public ReadOnly Property DestBasePath() As String
        Get
            Return Me._DestBasePath
        End Get
    End Property


    ''' <summary>
    ''' This is True only when SetFlags found a "!~Del" or "!~Delete" marker in the file name.
    ''' </summary>
    Public ReadOnly Property IsDeleteDirective() As Boolean
        Get
            Return Me._IsDeleteDirective
        End Get
    End Property

    Public ReadOnly Property FileInfo() As PersistedFileInfo
        Get
            Return Me._fi
        End Get
    End Property

    Public ReadOnly Property IsContained() As Boolean
        Get
            Return Me._IsContained
        End Get
    End Property

    Public ReadOnly Property ContainerFileName() As String
        Get
            Return Me._ContainerFileName
        End Get
    End Property

    Public ReadOnly Property CompressedPath() As String
        Get
            Return Me._CompressedPath
        End Get
    End Property

    Public ReadOnly Property ExtractEnabled() As Boolean
        Get
            Return Me._ExtractEnabled
        End Get
    End Property

    Public ReadOnly Property IsDirectory() As Boolean
        Get
            Return Me._IsDirectory
        End Get
    End Property

    ''' <summary>
    ''' The property is writable because FileRecord.CompareTo and the catalog's status methods
    ''' overwrite it as comparisons and saves run.
    ''' </summary>
    Public Property Status() As FileStatusType
        Get
            Return Me._Status
        End Get
        Set(ByVal value As FileStatusType)
            Me._Status = value
        End Set
    End Property

    ''' <summary>
    ''' Supplies the name, length, date and folder for the record. SetFlags may rewrite its Name.
    ''' </summary>
    Private _fi As PersistedFileInfo
    Private _DestFolderPath As String
    Private _DestBasePath As String
    Private _Status As FileStatusType
    Private _IsDeleteDirective As Boolean
    Private _IsContained As Boolean
    Private _IsDirectory As Boolean
    Private _CompressedPath As String
    Private _ContainerFileName As String
    Private _ContainerIndex As String
    Private _ExtractEnabled As Boolean


    ''' <summary>
    ''' Builds a record from values already known, such as a file listed inside a container.
    ''' Directories get a placeholder date and length, and only non-directories pass through
    ''' SetFlags.
    ''' </summary>
    Public Sub New(ByVal FileName As String, _
                   ByVal SourceFolderPath As String, _
                   ByVal DestFolderPath As String, _
                   ByVal ModDate As DateTime, _
                   ByVal FileLengthInBytes As Long, _
                   ByVal Status As FileStatusType, _
                   ByVal IsCompressed As Boolean, _
                   ByVal CompressedPath As String, _
                   ByVal ContainerFileName As String, _
                   ByVal ExtractMe As Boolean, _
                   ByVal IndexInContainer As Integer, _
                   ByVal IsDirectory As Boolean)

        ' Directories skip SetFlags, so a directory name never becomes a delete directive, and
        ' _IsDeleteDirective keeps its default of False.
        If IsDirectory Then
            Me._fi = New PersistedFileInfo(FileName, SourceFolderPath, DateTime.MinValue, 0)
        Else
            Me._fi = New PersistedFileInfo(FileName, SourceFolderPath, ModDate, FileLengthInBytes)
            Me.SetFlags(True)
        End If

        Me._IsDirectory = IsDirectory
        Me._DestFolderPath = DestFolderPath
        ' The result takes the first Len(DestFolderPath) - Len(CompressedPath) characters. For
        ' example, "C:\Out\pkg\" with CompressedPath "pkg\" gives "C:\Out\", and an empty
        ' CompressedPath leaves the folder whole. CompressedPath must not be longer than
        ' DestFolderPath, because a negative length makes Mid throw ArgumentException.
        Me._DestBasePath = Mid(DestFolderPath, 1, Len(DestFolderPath) - Len(CompressedPath))
        Me._Status = Status
        Me._IsContained = IsCompressed
        Me._CompressedPath = CompressedPath
        Me._ContainerFileName = ContainerFileName
        Me._ExtractEnabled = ExtractMe
        Me._ContainerIndex = IndexInContainer

    End Sub

    ''' <summary>
    ''' Used by Fill for each entry in the resource XML. It reads real metadata from disk when the
    ''' source file exists, and uses a placeholder when it does not.
    ''' </summary>
    Public Sub New(ByVal FileName As String, _
                    ByVal SourceFolderPath As String, _
                    ByVal DestFolderPath As String, _
                    ByVal ExtractMe As Boolean, _
                    ByVal IsDirectory As Boolean)


        ' The name is checked on disk with any "!~" marker still in it. Because `And` does not
        ' short-circuit, File.Exists runs even for directories. A missing file or a directory gets
        ' the MinValue date and zero length.
        If File.Exists(SourceFolderPath & FileName) And Not IsDirectory Then
            Me._fi = New PersistedFileInfo(New FileInfo(SourceFolderPath & FileName))
            Me.SetFlags(False)
        Else
            Me._fi = New PersistedFileInfo(FileName, SourceFolderPath, DateTime.MinValue, 0)
            Me.SetFlags(True)
        End If

        Me._IsDirectory = IsDirectory
        Me._DestFolderPath = DestFolderPath
        Me._DestBasePath = Me._DestFolderPath
        Me._Status = FileStatusType.Initialized
        Me._IsContained = False
        Me._CompressedPath = ""
        Me._ContainerFileName = ""
        Me._ExtractEnabled = ExtractMe
        ' Records built this way are never treated as contained, so the container fields are empty
        ' and the index is -1.
        Me._ContainerIndex = -1

    End Sub


    ''' <summary>
    ''' Checks run in a fixed order: uninitialised source, missing other record, directory mismatch,
    ''' destination path, optional source path, then date and size. A Nothing Other returns
    ''' DestDifferentPath, which makes the catalog CompareTo switch to lookup by path. For example,
    ''' with equal paths and dates, 100 bytes against 120 returns DestSizeLarger. The early returns
    ''' for Unknown and for a directory mismatch leave Status unchanged; every other outcome sets
    ''' Status to Same or Different.
    ''' </summary>
    Public Function CompareTo(ByVal Other As FileRecord, ByVal CompareSourcePath As Boolean) As FileCompResultType

        If Me.Status = FileStatusType.Unknown Then
            Return FileCompResultType.SourceNotInitialized
        End If

        If Other Is Nothing Then
            Me.Status = FileStatusType.Different
            Return FileCompResultType.DestDifferentPath
        End If

        If Other.Status = FileStatusType.Unknown Then
            Return FileCompResultType.DestNotInitialized
        End If

        If Me.IsDirectory AndAlso Not Other.IsDirectory Then
            Return FileCompResultType.NotComparable
        ElseIf Not Me.IsDirectory AndAlso Other.IsDirectory Then
            Return FileCompResultType.NotComparable
        End If

        ' Directories are compared only by destination folder. Option Compare Text makes this
        ' string test case-insensitive.
        If Me.IsDirectory AndAlso (Me.DestFolderPath <> Other.DestFolderPath) Then
            Me.Status = FileStatusType.Different
            Return FileCompResultType.DestDifferentPath
        ElseIf Me.IsDirectory AndAlso (Me.DestFolderPath = Other.DestFolderPath) Then
            Me.Status = FileStatusType.Same
            Return FileCompResultType.Identical
        End If

        ' Under Option Compare Text, paths that differ only in letter case count as the same
        ' destination.
        If Me.DestFullPath <> Other.DestFullPath Then
            Me.Status = FileStatusType.Different
            Return FileCompResultType.DestDifferentPath
        End If

        If CompareSourcePath = True Then
            If Me.SourceFullPath <> Other.SourceFullPath Then
                Me.Status = FileStatusType.Different
                Return FileCompResultType.SourceDifferentPath
            End If
        End If

        ' The date is tested before the size, so a later date on the other record returns
        ' DestDateLater whatever the lengths are. A later date on this record returns
        ' NotComparable.
        If Me.FileDateUTC < Other.FileDateUTC Then
            Me.Status = FileStatusType.Different
            Return FileCompResultType.DestDateLater
        ElseIf Me.FileLengthBytes < Other.FileLengthBytes Then
            Me.Status = FileStatusType.Different
            Return FileCompResultType.DestSizeLarger
        ElseIf Me.FileDateUTC > Other.FileDateUTC Then
            Me.Status = FileStatusType.Different
            Return FileCompResultType.NotComparable
        ElseIf Me.FileLengthBytes > Other.FileLengthBytes Then
            Me.Status = FileStatusType.Different
            Return FileCompResultType.DestSizeSmaller
        Else
            Me.Status = FileStatusType.Same
            Return FileCompResultType.Identical
        End If

    End Function

    ''' <summary>
    ''' Directories always report Different, and delete directives always report Extra. Other files
    ''' rely on the = operator between PersistedFileInfo and FileInfo. The result is both stored in
    ''' Status and returned.
    ''' </summary>
    Public Function CompareToDestination(ByVal DestInfo As FileInfo) As FileStatusType
        If Me.IsDirectory Then
            Me.Status = FileStatusType.Different
            Return FileStatusType.Different
        End If
        If Me._IsDeleteDirective Then
            Me.Status = FileStatusType.Extra
            Return FileStatusType.Extra
        End If

        If Me._fi = DestInfo Then
            Me._Status = FileStatusType.Same
            Return FileStatusType.Same
        Else
            Me._Status = FileStatusType.Different
            Return FileStatusType.Different
        End If
    End Function

    ''' <summary>
    ''' The test is case-insensitive under Option Compare Text, but a trailing separator matters:
    ''' "C:\Out" and "C:\Out\" count as Different.
    ''' </summary>
    Public Function CompareToDestinationFolder(ByVal DestinationFolderPath As String) As FileStatusType

        If DestinationFolderPath = Me._DestFolderPath Then
            Me.Status = FileStatusType.Same
            Return FileStatusType.Same
        Else
            Me.Status = FileStatusType.Different
            Return FileStatusType.Different
        End If

    End Function

    ''' <summary>
    ''' Only "!~Delete" and "!~Del" are recognised, case-insensitively. "!~Delete" is tested first
    ''' because "!~Del" is its prefix, and testing the short form first would leave "ete" in the
    ''' name. For example, "report.txt !~Delete" becomes "report.txt" and is flagged. Any other "!~"
    ''' text leaves the name unchanged and the flag False.
    ''' </summary>
    Private Sub SetFlags(ByVal SetFileExistsFlag As Boolean)

        Dim blnIsDeleteDirective As Boolean = False

        If InStr(Me._fi.Name, "!~", CompareMethod.Text) > 0 Then
            If InStr(Me._fi.Name, "!~Delete", CompareMethod.Text) > 0 Then
                Me._fi.Name = Trim(Replace(Me._fi.Name, "!~Delete", "", Compare:=CompareMethod.Text))
                blnIsDeleteDirective = True
            ElseIf InStr(Me._fi.Name, "!~Del", CompareMethod.Text) > 0 Then
                Me._fi.Name = Trim(Replace(Me._fi.Name, "!~Del", "", Compare:=CompareMethod.Text))
                blnIsDeleteDirective = True
            End If
        End If

        Me._IsDeleteDirective = blnIsDeleteDirective

    End Sub

End Class

''' <summary>
''' Holds an XPath string through XMLPath; the parameterless constructor leaves it as Nothing.
''' </summary>
<Serializable()> _
Public Class XPathMapping

    Public Sub New()

    End Sub

    Property XMLPath() As String
        Get
            Return Me._XMLPath
        End Get
        Set(ByVal value As String)
            Me._XMLPath = value
        End Set
    End Property

    Private _XMLPath As String
    Private _DestFieldName As String


End Class

''' <summary>
''' Records are keyed by the Order attribute read from the resource XML, so enumeration and
''' positional access follow that order. DestinationKeys maps each destination full path back to its
''' order key. Catalogs are created only through Open, then compared, marked and saved in binary
''' form.
''' </summary>
<Serializable()> _
Public Class ResourceCatalog
        Inherits SortedList(Of Integer, FileRecord)

    ''' <summary>
    ''' The keys ignore case under the invariant culture, matching the case-insensitive path
    ''' comparisons elsewhere. Only Fill adds entries, and ItemByDestPath reads them.
    ''' </summary>
    Dim DestinationKeys As Dictionary(Of String, Integer)


    Private _ResourceFileInfo As PersistedFileInfo
    Public ReadOnly Property ResourceFileInfo() As PersistedFileInfo
        Get
            Return Me._ResourceFileInfo
        End Get
    End Property
    ''' <summary>
    ''' Takes the snapshot that ValidateResourceList later compares against the resource list file
    ''' on disk.
    ''' </summary>
    Public Sub SetResourceFileInfo(ByVal NewFileInfo As FileInfo)
        Me._ResourceFileInfo = New PersistedFileInfo(NewFileInfo)
    End Sub


    ''' <summary>
    ''' After a load this is Initialized on success or Unknown on failure. CompareTo sets it to Same
    ''' or Different, and SetDirty sets it to Dirty.
    ''' </summary>
    Public ReadOnly Property Status() As FileStatusType
        Get
            Return Me._Status
        End Get
    End Property


    Public ReadOnly Property LastMessage() As String
        Get
            Return Me._LastMessage
        End Get
    End Property


    Public Property ResourceListPath() As String
        Get
            Return Me._ResourceListPath
        End Get
        Set(ByVal Value As String)
            Me._ResourceListPath = Value
        End Set
    End Property

    Public ReadOnly Property CatalogVersion() As String
        Get
            Return Me._CatalogVersion
        End Get
    End Property


    Private Sub New(ByVal ResourceListPath As String, ByVal ListType As String)
        Me._ResourceListPath = ResourceListPath
        Me.DestinationKeys = New Dictionary(Of String, Integer)(StringComparer.InvariantCultureIgnoreCase)
        ' Set only at construction. A catalog restored by BinaryFormatter skips this constructor,
        ' so it holds the value read from the stream instead.
        Me._CatalogVersion = My.Resources.ResourceCatalogCurrentVersion
    End Sub


    Private _ResourceListPath As String
    Private ReadOnly _CatalogVersion As String
    Private _Status As FileStatusType
    Private _LastMessage As String
    Private _Messages As List(Of String)

    ''' <summary>
    ''' Always creates a fresh catalog into the ByRef argument. For Binary storage, a successful
    ''' load replaces it with the deserialized object. A file that cannot be opened makes
    ''' XmlReader.Create or the FileStream constructor throw to the caller. An unlisted storage type
    ''' loads nothing and returns Nothing.
    ''' </summary>
    Public Shared Function Open(ByVal CatalogType As CrossoverLib.CatalogStorageType, ByVal ResourceListPath As String, ByRef Catalog As ResourceCatalog) As String

        Catalog = New ResourceCatalog(ResourceListPath, CatalogType.ToString)

        Select Case CatalogType
            Case CatalogStorageType.Xml
                Catalog.OpenXML()
            Case CatalogStorageType.Binary
                Catalog.DeserializeFileCatalog(ResourceListPath, Catalog)
        End Select

        Return Catalog.LastMessage

    End Function

    ''' <summary>
    ''' Returns "Fail" when no snapshot has been taken or the file is missing. Otherwise it returns
    ''' the Boolean result of the snapshot comparison converted to its string form.
    ''' </summary>
    Public Function ValidateResourceList(ByVal ResourceListPath As String) As String
        Dim ResourceFileInfo As FileInfo

        If Me._ResourceFileInfo Is Nothing Then
            Return "Fail"
        End If

        If Not File.Exists(ResourceListPath) Then
            Return "Fail"
        Else
            ResourceFileInfo = New FileInfo(ResourceListPath)
        End If

        Return Me._ResourceFileInfo = ResourceFileInfo

    End Function

    ''' <summary>
    ''' Lookup ignores case. The stored order is used as a SortedList key, not a position. A missing
    ''' path returns Nothing, which FileRecord.CompareTo reports as DestDifferentPath.
    ''' </summary>
    Public Function ItemByDestPath(ByVal DestFullPath As String) As FileRecord

        Dim blnRet As Boolean
        Dim intIndex As Integer

        blnRet = Me.DestinationKeys.TryGetValue(DestFullPath, intIndex)

        If blnRet Then
            Return Me.Item(intIndex)
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' "Pass" means the comparison ran, not that the catalogs match; the outcome is in Status and
    ''' in each record's Status. With ShortCut, it returns at the first difference. Records are
    ''' paired by position until the counts differ or a path mismatch occurs, then looked up by
    ''' destination path. For example, three records against two are all looked up by path. Records
    ''' present only in the other catalog are never visited.
    ''' </summary>
    Public Function CompareTo(ByVal other As ResourceCatalog, ByVal ShortCut As Boolean) As String

        Dim intIndex As Integer
        Dim FileNotFoundInDest As Boolean = False
        Dim CompResult As FileCompResultType

        Try

            If Me._Status = FileStatusType.Unknown Then
                Return "Fail: Resource Catalog is incomplete; no comparison can be made"
            End If

            Me._Status = FileStatusType.Same

            If Me.Count <> other.Count Then
                Me._Status = FileStatusType.Different
                If ShortCut Then
                    Return "Pass"
                End If
                FileNotFoundInDest = True
            End If


            For intIndex = 0 To Me.Count - 1

                If FileNotFoundInDest Then
                    CompResult = Me.ElementAt(intIndex).Value.CompareTo(other.ItemByDestPath(Me.ElementAt(intIndex).Value.DestFullPath), True)
                Else
                    ' Pairing by position works only while both lists hold matching order keys,
                    ' since each SortedList enumerates in key order.
                    CompResult = Me.ElementAt(intIndex).Value.CompareTo(other.ElementAt(intIndex).Value, True)
                End If


                If CompResult <> FileCompResultType.Identical Then
                    Me._Status = FileStatusType.Different
                    If ShortCut Then Return "Pass"
                    ' After a path mismatch, later positions may be shifted, so the remaining
                    ' records are matched by destination path instead.
                    If CompResult = FileCompResultType.DestDifferentPath Then
                        FileNotFoundInDest = True
                    End If
                End If

            Next

            Return "Pass"

        Catch ex As Exception
            ' On an exception the catalog is returned to Initialized, so its Status does not show
            ' a half-finished comparison as Same.
            Me._Status = FileStatusType.Initialized
            Return "Fail: Comparison failed due to error: " & ex.Message
        End Try

    End Function

    ''' <summary>
    ''' Marks the catalog and every record Dirty.
    ''' </summary>
    Public Sub SetDirty()

        Dim kvp As KeyValuePair(Of Integer, FileRecord)

        Me._Status = FileStatusType.Dirty

        For Each kvp In Me
            kvp.Value.Status = FileStatusType.Dirty
        Next

    End Sub

    ''' <summary>
    ''' The index is a position in sorted order, not an Order key. An Index equal to Count is
    ''' accepted and changes nothing, and larger or negative values are ignored.
    ''' </summary>
    Public Sub SetStatusStartingAt(ByVal Index As Integer, ByVal NewStatus As FileStatusType)

        Dim intIndex As Integer

        If Index > Me.Count Then
            Return
        End If

        If Index < 0 Then
            Return
        End If

        For intIndex = Index To Me.Count - 1
            Me.Values(intIndex).Status = NewStatus
        Next

    End Sub

    ''' <summary>
    ''' Sets one record by position; an index outside 0 to Count-1 is ignored.
    ''' </summary>
    Public Sub SetStatusAt(ByVal Index As Integer, ByVal NewStatus As FileStatusType)

        If Index >= Me.Count Then
            Return
        End If

        If Index < 0 Then
            Return
        End If

        Me.Values(Index).Status = NewStatus

    End Sub

    ''' <summary>
    ''' Saves this catalog in binary form. CleanMe must pass first, so the saved records all carry
    ''' Initialized.
    ''' </summary>
    Public Function SaveAs(ByVal FilePath As String) As String

        Return Me.SerializeFileCatalog(FilePath, Me)

    End Function

    ''' <summary>
    ''' Reads each /ResourceListDocuments/Document node's Local attributes into a FileRecord, keyed
    ''' by Order, and registers its destination path. It returns "Pass", a single "Warn" message, or
    ''' a "Fail" message.
    ''' </summary>
    Private Function Fill(ByVal Reader As XmlReader) As String

        Dim Path As String, DestPath As String

        Dim ExtractMe As Boolean
        Dim suffix As String

        Dim msg As String = ""
        Dim navNode As XPathNavigator

        Dim doc As XPathDocument
        Dim nav As XPathNavigator
        Dim nodesResource As XPathNodeIterator
        Dim intOrder As Integer
        Dim intExistingOrder As Integer
        Dim newRecord As FileRecord
        Dim RetBool As Boolean
        Dim Existing As FileRecord = Nothing
        Dim Msgbuilder As StringBuilder = New StringBuilder

        Dim supportedTypes() As String
        Dim RetFromTryGet As Boolean

        Dim IsZip As Boolean
        Dim ExtAttrExists As Boolean

        Dim StaticFileName As String = ""

        Try

            doc = New XPathDocument(Reader)
            nav = doc.CreateNavigator
            nodesResource = nav.Select("/ResourceListDocuments/Document")
            supportedTypes = My.Resources.SupportedCompressionTypes.Split(";")

            While nodesResource.MoveNext

                StaticFileName = "<Not found>"


                navNode = nodesResource.Current.SelectSingleNode(".//GeneralAttribute[@Name = 'DocumentName']")
                navNode = nodesResource.Current.SelectSingleNode("./Local/@FileSourceLocation")
                ' If the attribute is absent, navNode is Nothing and the NullReferenceException
                ' lands in the general handler as a Fail message.
                Path = navNode.Value
                ' A trailing backslash is ensured so that later concatenation works; for example,
                ' "C:\Src" becomes "C:\Src\".
                Path &= IIf(Path.EndsWith("\"), "", "\")

                navNode = nodesResource.Current.SelectSingleNode("./Local/@FileName")
                ' An empty FileName makes the record a directory, through the last constructor
                ' argument below.
                StaticFileName = navNode.Value

                navNode = nodesResource.Current.SelectSingleNode("./Local/@FileDestinationLocation")
                DestPath = navNode.Value
                DestPath &= IIf(DestPath.EndsWith("\"), "", "\")

                navNode = nodesResource.Current.SelectSingleNode("./Local/@FileStatus")

                navNode = nodesResource.Current.SelectSingleNode("./Local/@Order")
                ' Text that is not numeric raises InvalidCastException, which also ends in the
                ' general Fail message.
                intOrder = CInt(navNode.Value)


                'If the packed files are "ExtractMe" then they are to be extracted to
                'the destination path instead of just being copied.
                'Whether or not a file is extractible is determined by the file type.
                IsZip = False
                ' Suffixes come from a semicolon-separated resource string and are matched with a
                ' leading dot, ignoring case. For example, "pack.ZIP" would match a listed "zip".
                For Each suffix In supportedTypes
                    If StaticFileName.EndsWith("." & suffix, StringComparison.OrdinalIgnoreCase) Then
                        IsZip = True
                        Exit For
                    End If
                Next

                If IsZip Then
                    Try 'Do this in a try catch because the attribute may not be there
                        ExtAttrExists = False
                        ' SelectSingleNode returns Nothing for a missing attribute, so this check
                        ' is what normally triggers the default. CBool accepts "True" or "False",
                        ' and other text raises InvalidCastException, which is not caught here.
                        navNode = nodesResource.Current.SelectSingleNode("./Local/@ExtractFiles")
                        If navNode Is Nothing Then
                            ExtAttrExists = True
                        Else
                            ExtractMe = CBool(navNode.Value)
                        End If
                    Catch ex As NullReferenceException
                        ExtAttrExists = True
                    End Try
                    If ExtAttrExists Then
                        'Default to extracting (not copying) a file when the attribute isn't in
                        'the resource xml document and when the container file is supported
                        ExtractMe = IsZip
                        ' Only one warning is kept however many containers lack the attribute, and
                        ' it replaces "Pass" as the result.
                        If Msgbuilder.Length = 0 Then
                            Msgbuilder.Append("Warn: At least one resource container file is missing the ExtractFiles attribute; " & _
                                        "any container file missing this attribute will be extracted (not copied) to the destination")
                        End If
                    End If
                Else
                    'If not supported, set Extract flag false
                    ExtractMe = False
                End If


                newRecord = New FileRecord(StaticFileName, _
                                            Path, _
                                            DestPath, _
                                            ExtractMe, _
                                            (StaticFileName = ""))

                ' A repeated Order throws DuplicateNameException, which the general handler turns
                ' into a Fail message. Records added before that point stay in the catalog.
                RetBool = Me.TryGetValue(intOrder, Existing)

                If RetBool Then
                    Throw New DuplicateNameException(String.Concat("More than one file in the resource XML file has the order '", intOrder, "'"))
                Else
                    Me.Add(intOrder, newRecord)
                End If

                ' A directory record's key is just its destination folder. On a duplicate path,
                ' the record has already been added under its order, so it remains in the list
                ' without a destination key.
                RetFromTryGet = Me.DestinationKeys.TryGetValue(DestPath & StaticFileName, intExistingOrder)

                If RetFromTryGet Then
                    Throw New DuplicateNameException(String.Concat("More than one file resource XML file in the has the the path '", DestPath & StaticFileName, "'"))
                Else
                    Me.DestinationKeys.Add(DestPath & StaticFileName, intOrder)
                End If

            End While

            If Msgbuilder.Length > 0 Then
                msg = Msgbuilder.ToString
            Else
                msg = "Pass"
            End If

        Catch ex As ArgumentNullException
            Return "Fail: Resource catalog contains a null file name"

        Catch ex As System.Security.SecurityException
            Return "Fail: referenced file '" & StaticFileName & "': the caller does not have the required permission"

        Catch ex As ArgumentException
            Return "Fail: referenced file '" & StaticFileName & "' is empty, contains only white spaces, or contains invalid characters"

        Catch ex As UnauthorizedAccessException
            Return "Fail: reference file '" & StaticFileName & "' - access to fileName is denied"

        Catch ex As PathTooLongException
            Return "Fail: reference file '" & StaticFileName & "' - the specified path, file name, or both exceed the system-defined maximum length (260 chars)"

        Catch ex As NotSupportedException
            Return "Fail: reference file '" & StaticFileName & "' - fileName contains a colon (:) in the middle of the string"

        Catch ex As Exception
            If msg = "" Then
                msg = "Fail: Error while reading the resource XML file: " & ex.Message
            End If
        End Try

        Return msg

    End Function

    ''' <summary>
    ''' Runs before every save. It stops at the first record whose Status is Unknown, so records
    ''' before it have already been reset to Initialized, and the catalog Status is Initialized in
    ''' either case.
    ''' </summary>
    Private Function CleanMe() As String

        Dim kvp As KeyValuePair(Of Integer, FileRecord)
        Me._Status = FileStatusType.Initialized


        For Each kvp In Me

            If kvp.Value.Status = FileStatusType.Unknown Then
                Return "Fail: Resource Catalog cannot be saved in an unverified state - the resource contains at least one record that points to a missing, unreachable, or damaged file"
            Else
                kvp.Value.Status = FileStatusType.Initialized
            End If

        Next

        Return "Pass"

    End Function

    ''' <summary>
    ''' An existing file is truncated, or a new one is created, and the stream is closed in Finally
    ''' even after a failure. If serialization fails, the file can be left empty or partly written.
    ''' RetVal is set to "Pass" before Serialize so that any catch can overwrite it.
    ''' </summary>
    Private Function SerializeFileCatalog(ByVal Location As String, ByVal Cat As ResourceCatalog) As String
        Dim FileStream As FileStream = Nothing
        Dim BinFormatter As BinaryFormatter
        Dim RetVal As String

        RetVal = Me.CleanMe

        If RetVal <> "Pass" Then
            Return RetVal
        End If

        Try

            If File.Exists(Location) Then
                FileStream = New FileStream(Location, FileMode.Truncate)
            Else
                FileStream = New FileStream(Location, FileMode.Create)
            End If

            BinFormatter = New BinaryFormatter()
            RetVal = "Pass"
            BinFormatter.Serialize(FileStream, Cat)

        Catch ex As SerializationException
            RetVal = "Fail: Serialization Failed due to error: " & ex.Message
        Catch ex As PathTooLongException
            RetVal = "Fail: The specified path, file name, or both exceed the system-defined maximum length (508 chars)"
        Catch ex As Exception
            RetVal = "Fail: " & ex.Message
        Finally
            If Not FileStream Is Nothing Then FileStream.Close()
        End Try

        Return RetVal

    End Function

    ''' <summary>
    ''' Uses CatalogBinder as the formatter's Binder. On success, Cat is replaced by the restored
    ''' object, which gets Pass and Initialized. On SerializationException the failure is written to
    ''' Me, which in Open is still the object Cat refers to, so the returned message carries it.
    ''' Other exceptions leave this method once the stream is closed.
    ''' </summary>
    Private Function DeserializeFileCatalog(ByVal Path As String, ByRef Cat As ResourceCatalog) As String
        Dim FileStream As New FileStream(Path, FileMode.Open)

        Try
            Dim BinFormatter As New BinaryFormatter() With {.Binder = New CatalogBinder}
            Cat = CType(BinFormatter.Deserialize(FileStream), ResourceCatalog)
            Cat._LastMessage = "Pass"
            Cat._Status = FileStatusType.Initialized
        Catch ex As SerializationException
            Me._Status = FileStatusType.Unknown
            Me._LastMessage = "Fail: Deserialization Failed due to error: " & ex.Message
        Finally
            If Not FileStream Is Nothing Then
                FileStream.Close()
            End If
        End Try

        Return Cat._LastMessage

    End Function

    ''' <summary>
    ''' Fragment conformance lets the file hold more than one top-level element without being
    ''' rejected. The file snapshot is taken before Fill, and any message not starting with "Fail"
    ''' counts as a successful load.
    ''' </summary>
    Private Sub OpenXML()

        Dim Settings As XmlReaderSettings = New XmlReaderSettings()
        Settings.ConformanceLevel = ConformanceLevel.Fragment
        Settings.IgnoreWhitespace = True
        Settings.IgnoreComments = True
        Dim Reader As XmlReader = XmlReader.Create(Me._ResourceListPath, Settings)

        Me._ResourceFileInfo = New PersistedFileInfo(New FileInfo(Me._ResourceListPath))
        Me._LastMessage = Fill(Reader)

        Reader.Close()
        Reader = Nothing
        If (Me._LastMessage.StartsWith("Fail")) Then
            Me._Status = FileStatusType.Unknown
        Else
            Me._Status = FileStatusType.Initialized
        End If

    End Sub

End Class
