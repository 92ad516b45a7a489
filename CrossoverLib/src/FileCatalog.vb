Option Compare Text

Imports System.IO
Imports System.Collections.ObjectModel
Imports CabLib
Imports SevenZip
Imports Ionic.Zip
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Runtime.Serialization

<Serializable()>
Public Class FileCatalog

#Region "Data Members"
    Private _IsInitialized As Boolean = False
    Private _ResourceListPath As String
    Private _ResourceFileInfo As PersistedFileInfo
    Private _IgnoreInvalidCompressedFiles As Boolean = False
    Private _Messages As New List(Of String)

    Public Property IgnoreInvalidCompressedFiles() As Boolean
        Get
            Return _IgnoreInvalidCompressedFiles
        End Get
        Set(ByVal value As Boolean)
            _IgnoreInvalidCompressedFiles = value
        End Set
    End Property

    Private ReadOnly _CatalogVersion As String = My.Resources.SourceCatalogCurrentVersion
    Public ReadOnly Property CatalogVersion() As String
        Get
            Return _CatalogVersion
        End Get
    End Property

    Public ReadOnly Property ResourceFileInfo() As PersistedFileInfo
        Get
            Return _ResourceFileInfo
        End Get
    End Property

    Public Sub SetResourceFileInfo(ByVal NewFileInfo As System.IO.FileInfo)
        _ResourceFileInfo = New PersistedFileInfo(NewFileInfo)
    End Sub
#End Region

Sub New()

End Sub

Function ValidateResourceList(ByVal ResourceListPath As String) As String

    Dim fi As System.IO.FileInfo

    If _ResourceFileInfo Is Nothing Then Return "Fail"

    'need to check 4 things - the resource list still exists, is the resource list's name the same, is the path the same, and has the file been modified since the last file scan
    If Not File.Exists(ResourceListPath) Then Return "Fail"
    fi = New System.IO.FileInfo(ResourceListPath)

    'check if supplied path is equivalent to the resource path of our resource list
    Return CStr(_ResourceFileInfo = fi)
End Function

    Private Function AddRecord(ByVal ResourceRecord As FileRecord, Optional ByVal NewStatus As FileStatusType = FileStatusType.Same) As String

        Dim rec As FileRecord = Nothing
        Dim FolderFileCount As Long
        Dim curValue As Long
        Dim FolderExists As Boolean

        If NewStatus <> FileStatusType.Same Then ResourceRecord.Status = NewStatus

    Try
        If Records.TryGetValue(ResourceRecord.DestFullPath, rec) Then
            Records(ResourceRecord.DestFullPath) = ResourceRecord
        Else
            Records.Add(ResourceRecord.DestFullPath, ResourceRecord)

            'add folder to folders collection
            FolderExists = Folders.TryGetValue(ResourceRecord.DestFolderPath, curValue)

            'add count of files to size of DirectoryInfo.Length is meaningless for directories, files within them MUST be counted
            FolderFileCount = IIf(ResourceRecord.IsDirectory, 0, 1)
            If FolderExists Then
                If FolderFileCount > 0 Then Folders(ResourceRecord.DestFolderPath) = curValue + FolderFileCount
            Else
                Folders.Add(ResourceRecord.DestFolderPath, FolderFileCount)
                curValue = Folders(ResourceRecord.DestFolderPath)
            End If
        End If
        Return "Pass"
    Catch ex As Exception
        Return "Fail: " & ex.Message
    End Try

End Function

Private Records As New Dictionary(Of String, FileRecord)(New PathKeyComparer) 'hashtable (full path and file name, file record)
Private Folders As New Dictionary(Of String, Long)(New PathKeyComparer) 'hash table used to record the full path of folders
Private ExceptionFolders As New Dictionary(Of String, String)(New PathKeyComparer) 'folders that shouldn't have files removed or the user warned about mirroring or detail records / messeages
Private ExceptionFoldersWC As New SortedList(Of String, String)(New PathKeyComparer) 'Wiledcard paths that will prevent user warnings or deleting extra files when syncing destination

Private ContainedUpdates As Dictionary(Of String, CompressionRecords) '(container file path, compression records)
Private _CurContainerDestBasePath As String
Private _CurContainerSourceFolderPath As String
Private _CurContainerFileName As String
Private _CurCompressionSet As CompressionRecords

Public FileCount As Integer
Public FileCount2 As Integer

Public Function Build(ByRef Resource As ResourceCatalog, ByRef MirrorExceptions As List(Of String), ByRef Messages As List(Of String)) As String

    Dim ErrorStr As String = ""
    Dim CabExtractor As New CabLib.Extract
    Dim ArchivedFiles As ReadOnlyCollection(Of ArchiveFileInfo)

    Dim exidx As String = ""
    Dim rtnStr As String
    Dim rVal As Boolean
    Dim IsContainer As Boolean
    Dim pRec As FileRecord
    Dim Src7z As SevenZipExtractor = Nothing
    Dim FolderPath As String
    Dim FileDateUTC As DateTime

    'get a list of file types that need to be checked for compression and extracted into a collection for comparison for containers and containers within containers such as SCR, exe, etc.
    Dim InstallConstants() As String
    Dim CompReturn As Boolean
    Dim UncompressedFilePath As String
    Dim ZipStream As StringWriter
    Dim CompressionSet As CompressionRecords = Nothing
    Dim NewRecord As FileRecord

    ErrorStr = ""
    Dim ZipEx As ZipFile
    Dim rec7z As ArchiveFileInfo
    _Messages.Clear()
    SevenZipBase.SetLibraryPath(My.Settings.SevenZipLibraryPath)

    'register handler for CABLib Extract class's evBeforeCopyFile event
    AddHandler CabExtractor.evBeforeCopyFile, AddressOf FetchCABFileInfo
    Try
        InstallConstants = My.Resources.Resources.SupportedCompressionTypes.Split(";")

        'create or clear data members
        If Records Is Nothing Then
            Records = New Dictionary(Of String, FileRecord)(New PathKeyComparer)
        Else : Records.Clear()
        End If
        If Folders Is Nothing Then
            Folders = New Dictionary(Of String, Long)(New PathKeyComparer)
        Else : Folders.Clear()
        End If
        If ContainedUpdates Is Nothing Then
            ContainedUpdates = New Dictionary(Of String, CompressionRecords)(New PathKeyComparer)
        Else : ContainedUpdates.Clear()
        End If

        InitializeExceptions(MirrorExceptions)

        'fet info on the source resource list file
        _ResourceFileInfo = New PersistedFileInfo(New System.IO.FileInfo(Resource.ResourceListPath))

        'begin iterating through the list of source paths and files and build the source copy list with the file information by steping ahead one file at a time to compare each files
        For Each pKVP As KeyValuePair(Of Integer, FileRecord) In Resource
            pRec = pKVP.Value

            IsContainer = False
            CompReturn = False

            'check if the source folder path has been added the the list of exceptions and if not, add it
            rVal = ExceptionFolders.TryGetValue(pRec.SourceFolderPath, exidx)
            If rVal = False Then ExceptionFolders.Add(pRec.SourceFolderPath, "")
            'check if the FileRecord is a directory and if so, check if the target folder path has been added the the list of exceptions and if not, add it
            If pRec.IsDirectory Then
                If ExceptionFolders.TryGetValue(pRec.DestFolderPath, exidx) = False Then
                    ExceptionFolders.Add(pRec.DestFolderPath, "")
                End If
            End If

            For Each ConType As String In InstallConstants
                If pRec.FileName.EndsWith("." & ConType, StringComparison.OrdinalIgnoreCase) Then
                    CompReturn = True
                    Exit For
                End If
            Next
            If CompReturn = True AndAlso pRec.ExtractEnabled = False Then
                Messages.Add("Warn: File '" & pRec.FileName & "' is a container file but is not marked for extraction; it will be copied as-is")
            ElseIf CompReturn = False AndAlso pRec.ExtractEnabled Then
                If _IgnoreInvalidCompressedFiles Then 'skip the file and continue the copy process
                    Messages.Add("Warn: File '" & pRec.FileName & "' is marked for extraction but is not a supported file type; the file will be copied to the destination but it's contents will not be extracted")
                Else
                    _Messages.Add("Fail: File '" & pRec.FileName & "' is marked for extraction but is an unsupported file type; source catalog cannot be built")
                    Throw New IO.InvalidDataException("file '" & pRec.SourceFullPath & "' is marked for extraction but is an unsupported file type; source catalog cannot be built")
                End If
            ElseIf CompReturn = True AndAlso pRec.ExtractEnabled = True Then
                IsContainer = True
            End If

            If IsContainer = False Then
                AddRecord(pRec, FileStatusType.Initialized)
            Else 'file is a container
                With pRec
                    _CurContainerFileName = .FileName
                    'ensure dest path exists
                    If System.IO.Directory.Exists(.DestFolderPath) = False Then
                        System.IO.Directory.CreateDirectory(.DestFolderPath)
                    End If

                    _CurContainerDestBasePath = .DestFolderPath
                    _CurContainerSourceFolderPath = .SourceFolderPath

                    Dim CompressionExtension As String = Mid(.FileName, .FileName.Length - 2, 3)

                    If CompressionExtension = "cab" Then
                        ErrorStr = ValidateCABFile(CabExtractor, pRec)
                        If ErrorStr.StartsWith("Fail") Then 'don't validate contents of the file or add it to the list of files to copy
                            Continue For
                        Else
                            CabExtractor.ExtractFile(.SourceFullPath, .DestFolderPath)
                        End If
                    ElseIf CompressionExtension = "zip" Then
                        ErrorStr = ValidateZipFile(pRec)
                        If ErrorStr.StartsWith("Fail") Then
                            Continue For
                        Else
                            ZipStream = New StringWriter
                            ZipEx = ZipFile.Read(.SourceFullPath, New ReadOptions With {.StatusMessageWriter = ZipStream})
                            Using ZipEx
                                'extract the files
                                For Each ZipContainerEntry As ZipEntry In ZipEx
                                    If ZipContainerEntry.IsDirectory Then
                                        UncompressedFilePath = ""
                                        FolderPath = System.IO.Path.GetDirectoryName(ZipContainerEntry.FileName & "a").Replace("/", "\") & "\"
                                        FileDateUTC = Nothing
                                    Else
                                        UncompressedFilePath = System.IO.Path.GetFileName("c:\" & ZipContainerEntry.FileName)
                                        FolderPath = System.IO.Path.GetDirectoryName(ZipContainerEntry.FileName).Replace("/", "\") & "\"
                                        If FolderPath = "\" Then FolderPath = ""
                                        If ZipContainerEntry.ModifiedTime = CDate("#12:00:00 AM#") Then 'the container file's .lastwritetime property will equal 12:00 if it is not populated with the file's date
                                            Select Case ZipContainerEntry.LastModified.Kind
                                                Case DateTimeKind.Utc
                                                    FileDateUTC = ZipContainerEntry.LastModified
                                                Case Else
                                                    FileDateUTC = ZipContainerEntry.LastModified.ToUniversalTime
                                            End Select
                                        Else : FileDateUTC = ZipContainerEntry.ModifiedTime
                                        End If
                                    End If
                                    If Not IsWithinFolder(_CurContainerDestBasePath, _CurContainerDestBasePath & FolderPath & UncompressedFilePath) Then
                                        _Messages.Add("Warn: (Build Source Catalog) entry '" & ZipContainerEntry.FileName & "' in container '" & .SourceFullPath & "' resolves to a path outside the destination folder '" & _CurContainerDestBasePath & "'; it will be ignored")
                                        Continue For
                                    End If
                                    NewRecord = New FileRecord(UncompressedFilePath, _CurContainerSourceFolderPath, _CurContainerDestBasePath & FolderPath, FileDateUTC, ZipContainerEntry.UncompressedSize, FileStatusType.Initialized, True, FolderPath, _CurContainerFileName, False, -1, ZipContainerEntry.IsDirectory)
                                    AddRecord(NewRecord, FileStatusType.Same)
                                Next
                            End Using
                        End If
                    ElseIf CompressionExtension = ".7z" Then
                        ErrorStr = ValidateSevenZipFile(pRec, Src7z)
                        If ErrorStr.StartsWith("Fail") Then
                            Continue For
                        Else
                            Using Src7z
                                'get the list of files and process
                                ArchivedFiles = Src7z.ArchiveFileData
                                For Each rec7z In ArchivedFiles
                                    If rec7z.IsDirectory Then
                                        UncompressedFilePath = ""
                                        FolderPath = System.IO.Path.GetDirectoryName(rec7z.FileName & "\a").Replace("/", "\") & "\"
                                        FileDateUTC = Nothing
                                    Else
                                        UncompressedFilePath = System.IO.Path.GetFileName("c:\" & rec7z.FileName)
                                        FolderPath = System.IO.Path.GetDirectoryName(rec7z.FileName).Replace("/", "\") & "\"
                                        If FolderPath = "\" Then FolderPath = ""
                                        FileDateUTC = rec7z.LastWriteTime.ToUniversalTime
                                    End If
                                    If Not IsWithinFolder(_CurContainerDestBasePath, _CurContainerDestBasePath & FolderPath & UncompressedFilePath) Then
                                        _Messages.Add("Warn: (Build Source Catalog) entry '" & rec7z.FileName & "' in container '" & .SourceFullPath & "' resolves to a path outside the destination folder '" & _CurContainerDestBasePath & "'; it will be ignored")
                                        Continue For
                                    End If
                                    NewRecord = New FileRecord(UncompressedFilePath, _CurContainerSourceFolderPath, _CurContainerDestBasePath & FolderPath, FileDateUTC, CLng(rec7z.Size), FileStatusType.Initialized, True, FolderPath, _CurContainerFileName, False, rec7z.Index, rec7z.IsDirectory)
                                    AddRecord(NewRecord, FileStatusType.Same)
                                Next
                            End Using
                        End If
                    End If
                    'add container path to the list of containers
                    rVal = ContainedUpdates.TryGetValue(.SourceFullPath, CompressionSet)
                    If rVal = False Then
                        ContainedUpdates.Add(.SourceFullPath, New CompressionRecords(.DestFolderPath))
                    End If
                End With
            End If
        Next

        'scan the exceptions list for empty folders (those with no files in them because they are ether empty or contain files not copied from the source comp) so that they are checked in the source comp and mirror comp
        For Each kvp As KeyValuePair(Of String, Long) In Folders
            If kvp.Value = 0 AndAlso ExceptionFolders.TryGetValue(kvp.Key, exidx) = False Then ExceptionFolders.Add(kvp.Key, "")
        Next

        'unrigister handler for CABLib Extract class's evBeforeCopyFile event
        RemoveHandler CabExtractor.evBeforeCopyFile, AddressOf FetchCABFileInfo
        rtnStr = "Pass" : _Messages.Add("Pass: Completed Source Catalog Build")
    Catch ex As Exception
        rtnStr = ex.Message
    Finally
        CabExtractor = Nothing
    End Try

    Messages.AddRange(_Messages)

    Return rtnStr

End Function

Public Shared Function Open(ByVal CatalogType As CatalogType, ByRef Catalog As FileCatalog, ByRef CatPath As String, ByVal MirrorExceptions As List(Of String)) As String
    Dim ErrorStr As String = ""
    Dim CatName As String = ""

    'define the source catalog name to be loaded
    Select Case CatalogType
        Case CatalogType.Source
            CatName = My.Resources.Resources.SourceCatalogDefaultFileName
        Case Else
            Return "Fail: Invalid catalog type - this function can only be used to open source file catalogs"
    End Select

    Try
        If Not File.Exists(CatPath) Then
            'if the Catalog does not exist, create a new, empty FileCatalog and return it and display a warning message
            Catalog = New FileCatalog
            ErrorStr = "Warn: The " & CatalogType.ToString & " catalog '" & CatPath & "' cannot be found. The provided catalog is empty"
        Else 'attempt to deserialize the Catalog
            ErrorStr = DeserializeFileCatalog(CatPath, Catalog)
            If ErrorStr <> "Pass" Then
                Catalog = New FileCatalog
                ErrorStr = "Warn: The " & CatalogType.ToString & " catalog '" & CatPath & "' is damaged (Error: " & Mid(ErrorStr, 7) & "). The provided catalog is empty"
            End If
        End If

        Catalog.SupplementExceptions(MirrorExceptions)
        Return ErrorStr
    Catch ex As Exception
        Return "Fail: " & ex.Message
    End Try

End Function

Public Function SaveAs(ByVal FilePath As String) As String

    Return SerializeFileCatalog(FilePath, Me)

End Function

Public Sub ResetStatus()

    For Each kvp As KeyValuePair(Of String, FileRecord) In Records
        kvp.Value.Status = FileStatusType.Initialized
    Next

End Sub

Public Function CompareToDestination(ByVal UpdateDestination As Boolean, ByRef Results As ComparisonResults) As String
    Dim rtnstr As String = ""
    Dim CurrentStep As String
    Dim DestFileStatus As FileStatusType
    Dim cr As FileRecord
    Dim cor As CompressionRecords = Nothing
    Dim cabEx As CabLib.Extract = Nothing
    Dim cf As FileRecord = Nothing
    Dim RecordFound As Boolean
    Dim cfDir As System.IO.DirectoryInfo
    Dim WildCardException As Boolean = False
    Dim CompResults As Boolean = False
    If Not Results Is Nothing Then
        CompResults = True
    End If
    Dim ExceptionFoldersWCMatch As New Dictionary(Of String, String)(StringComparer.InvariantCultureIgnoreCase) 'Path,string
    Dim ExceptionFolderExists As Boolean

    Dim oSL As String = ""

    Try

        'run through the directories listed in the source catalog, and mkdir any non-existing folders on the destination
        'or, if the folder exists, to ensure that the destination is an exact mirror of the source, delete any files not present in the source and any files in the destination that are present in the source, but different, will be replaced with the source file
        For Each ePair As KeyValuePair(Of String, Long) In Me.Folders
            CurrentStep = "Folders"
            'the .FolderPath was calculated and stored at the time each SourceLocation entry was added

            'If the dest folder doesn't exist, mkdir, and add it to the results
            If System.IO.Directory.Exists(ePair.Key) = False Then
                System.IO.Directory.CreateDirectory(ePair.Key)
                'if the folder just created is listed in the catalog as having ever been seen, add it to the results
                If Records.TryGetValue(ePair.Key, cf) AndAlso cf.IsDirectory Then
                    cf.Status = FileStatusType.Same
                    If CompResults Then Results.Add(FileStatusType.Same, cf.DestFullPath, cf.FileInfo)
                End If
            Else
                'if the existing folder is listed in the catalog, add it to the results
                If Records.TryGetValue(ePair.Key, cf) AndAlso cf.IsDirectory Then
                    cf.Status = FileStatusType.Same
                    If CompResults Then Results.Add(FileStatusType.Same, cf.DestFullPath, cf.FileInfo)
                End If

                'the suppplied folder already exists, MIRROR = destination must be kept an exact mirror of the source, delete any files not present in the source, warn on any files with different contents without an entry of them in the all-exceptions list.  Files that are the same in source and dest will be updated by being copied to dest.
                'we know the foilder exists on the dest
                cfDir = New System.IO.DirectoryInfo(ePair.Key)

                'only add a warning once
                WildCardException = False
                ExceptionFolderExists = ExceptionFolders.TryGetValue(cfDir.FullName, oSL)

                If CompResults AndAlso Not ExceptionFoldersWCMatch.TryGetValue(cfDir.FullName, oSL) Then 'if we don't need any results, don't run this code at all
                    If ExceptionFolderExists Then
                        WildCardException = True
                    Else
                        'this folder is not in the default exception list, perform a wildcard on the first subfolder name in each supplied wildcard exception - (a) to see if the current folder is a wildcard exception if it hasn't been seen before and (b) to generate the message that warns the user that they have specified a mirror exception or that the system has inferred an exception
                        For Each Key As String In Me.ExceptionFoldersWC.Keys
                            If cfDir.FullName.Replace("/", "\").StartsWith(Key.Replace("/", "\"), StringComparison.InvariantCultureIgnoreCase) Then
                                WildCardException = True
                                'add the wildcard match to the exception folders
                                ExceptionFolders.Add(cfDir.FullName, "")
                                ExceptionFolderExists = True
                                Exit For
                            End If
                        Next
                    End If
                End If

                If WildCardException Then
                    Results.AddMessage("Warn: folder '" & cfDir.FullName & "' is a system, source, or user-specified exception for mirroring; files will be added and updated during synchronization but any pre-existing files not listed in the Resource List will be left as-is")
                    'record the match so that the message won't be repeated
                    ExceptionFoldersWCMatch.Add(cfDir.FullName, "")
                End If

                For Each DestFileObject As System.IO.FileSystemInfo In cfDir.GetFileSystemInfos
                    If TypeOf DestFileObject Is System.IO.FileInfo Then

                        'if the destination file is not present in the source resource catalog, delete it
                        RecordFound = Records.TryGetValue(DestFileObject.FullName, cf)
                        If RecordFound = False Then
                            'add info about the missing file to the results
                            If CompResults AndAlso Not ExceptionFolderExists Then
                                Results.Add(FileStatusType.Extra, DestFileObject.FullName, New PersistedFileInfo(CType(DestFileObject, System.IO.FileInfo)))
                            End If
                            If UpdateDestination And Not ExceptionFolderExists Then DeleteFile(DestFileObject.FullName, Results)
                        Else
                            'determine what the status should be based on reality rather than FileRecord's internal status, then add it to the comparison results
                            DestFileStatus = cf.CompareToDestination(CType(DestFileObject, System.IO.FileInfo))
                            If CompResults Then Results.Add(DestFileStatus, cf.DestFullPath, cf.FileInfo) 'add the item (by reference) to the destination comparison results
                            If UpdateDestination AndAlso DestFileStatus = FileStatusType.Extra Then DeleteFile(DestFileObject.FullName, Results) 'a delete directive removes the file
                        End If
                    End If
                Next
            End If

        Next

        'run through the source dictionary, any files alreadity existing in dest will have been deleted and re-added only if they needed updating in the previous run through the dest files, files not updated in dest already will only be updqted if contained in a compressed file.  IF contained in a compressed file, the file status is determined, then that status is evaluated to determine if the file should be decompressed (any file that DOESNT match this filestatus and IS contained will not have it's compressed conents compared)
        For Each kvp As KeyValuePair(Of String, FileRecord) In Records 'iterater through each file in the Source
            CurrentStep = "Records"
            cr = kvp.Value
            If cr.IsDeleteDirective Then Continue For 'a delete directive is never copied
            'compare the Dest to Source if the file has not yet been evalued (determined to be missing, new, changed (if contained then the container contents will be compared), etc.)
            If cr.Status = FileStatusType.Initialized Then
                'want a list of destination missing files if ever the file is missing
                If CompResults Then Results.Add(FileStatusType.Missing, cr.DestFullPath, cr.FileInfo)
            End If

            If UpdateDestination Then
                Select Case cr.Status
                    Case FileStatusType.Initialized, FileStatusType.Different
                        'these 2 are the only files that should be in the set to update

                    Case Else
                        Continue For
                End Select
                If cr.IsContained Then 'if the file is contained, determine if the CompRecs exist
                    If ContainedUpdates.TryGetValue(cr.SourceFullPath, cor) Then 'add the orig fullpath and filename to find teh comprecs without deconstructing the file name and fullname
                        'if null, then the source file is not listed in the containedUpdates list - this occurse if the file is duplicated or if it is not a supported filetype; if the file is duplicated in the source resource list although the warning may have been generated during sync, the warning about the container file not yet being present on the dest will be generated more than once
                        If cor Is Nothing Then
                            If CompResults Then Results.AddMessage("Fail: source file '" & cr.FileName & "' references container file '" & cr.SourceFullPath & "' which is missing from the internal container file list this file will not be copied to the destination")
                        Else
                            If cor.Records.TryGetValue(cr.CompressedPath & cr.FileName, cf) Then
                                'this is a duplicate file that would otherwise have been added to the CompressionSet.Records collection a second time, causing a problem when extracting the set
                                If CompResults Then Results.AddMessage("Fail: source file '" & cr.FileName & "' in container file '" & cr.SourceFullPath & "' is listed more than once in the Source Catalog all duplicates will be ignored for the purpose of file copy/update")
                            Else

                                'add a pointer to the FileRecord corresponding to the file in the corresponding container found in the catalog
                                cor.AddRecord(cr.CompressedPath & cr.FileName, cr)
                            End If

                        End If
                    End If
                Else
                    CopyFile(cr, Results)
                End If
            End If
        Next

        'for all of the items stored in the ContainedUpdates collection.  Each key is the full path of each container zip/cab/7z file.  Each value is a CompressionRecords instance that contains the destination base path and the record for each file to extract from the container

        If UpdateDestination AndAlso ContainedUpdates.Count > 0 Then
            CurrentStep = "Extract"
            For Each kvp As KeyValuePair(Of String, CompressionRecords) In ContainedUpdates

                cor = kvp.Value


                If cor.Records.Count > 0 Then
                    _CurCompressionSet = cor

                    'see if the file is a cab file

                    Dim FileCmp As String = Mid(kvp.Key, kvp.Key.Length - 2, 3)

                    If FileCmp = "cab" Then
                        'extract the cab contents
                        If IsNothing(cabEx) Then cabEx = New CabLib.Extract
                        'register handler for CABLib Extract class's evBeforeCopyFile event
                        AddHandler cabEx.evBeforeCopyFile, AddressOf ExtractTargetFilesFromCab
                        Try
                            cabEx.ExtractFile(kvp.Key, cor.DestBasePath)
                        Catch ex As Exception
                            If _IgnoreInvalidCompressedFiles Then
                                Results.AddMessage("Warn: The CAB file '" & kvp.Key & "' could not be extracted due to error: " & ex.Message & "; the CAB file and its contents will be ignored")
                                Continue For
                            Else
                                Throw New Exception(ex.Message)
                            End If
                        Finally
                            'unrigister handler for CABLib Extract class's evBeforeCopyFile event when complete
                            RemoveHandler cabEx.evBeforeCopyFile, AddressOf ExtractTargetFilesFromCab
                        End Try
                    ElseIf FileCmp = "zip" Then
                        rtnstr = ExtractZipFiles(kvp.Key)
                        If Not rtnstr.StartsWith("Pass") Then
                            If _IgnoreInvalidCompressedFiles Then
                                'if the results are from a file copy, skip copying the file and it's contained files.  If copying a file within a container, skip copying that file.
                                'regardless, add the error string for reporting by bubbling up, when it reaches the syn job (and it currently does), the error will be saved to the log file; in this manner, no error or postsync messages need to be saved in the individual file and container statuses need not be stored or computited (which is good for performance and memory usage when iterating through many thousands of files for each file activity)
                                Results.AddMessage("Warn: " & Mid(rtnstr, 7) & "; this file and its contents will be ignored")
                                Continue For
                            Else
                                Results.AddMessage(rtnstr)
                                Throw New Exception(Mid(rtnstr, 7))
                            End If
                        End If
                    ElseIf FileCmp = ".7z" Then
                        rtnstr = ExtractSevenZipFiles(kvp.Key)
                        If Not rtnstr.StartsWith("Pass") Then
                            If _IgnoreInvalidCompressedFiles Then
                                'if the results are from a file copy, skip copying the file and it's contained files.  If copying a file within a container, skip copying that file.
                                'regardless, add the error string for reporting by bubbling up, when it reaches the syn job (and it currently does), the error will be saved to the log file; in this manner, no error or postsync messages need to be saved in the individual file and container statuses need not be stored or computited (which is good for performance and memory usage when iterating through many thousands of files for each file activity)
                                Results.AddMessage("Warn: " & Mid(rtnstr, 7) & "; this file and its contents will be ignored")
                                Continue For
                            Else
                                Results.AddMessage(rtnstr)
                                Throw New Exception(Mid(rtnstr, 7))
                            End If
                        End If
                    Else
                        Results.AddMessage("Fail: source file '" & kvp.Key & "' is marked for extraction but is not a supported compressed file type. This file must either have extraction disabled allowing it to be copied as-is or it's compressed contents must be transfered to a supported compessed file type")
                        Continue For
                    End If

                End If

            Next
        End If

        Return "Pass"
    Catch ex As Exception
        Return "Fail: " & ex.Message
    Finally
        cabEx = Nothing
    End Try

End Function

Private Function ExtractSevenZipFiles(ByVal ContainerPath As String) As String

    Dim Src7z As SevenZipExtractor = Nothing
    Dim RecordCollection As Dictionary(Of String, FileRecord)

    Try
        If Not My.Settings.SevenZipSupportedLocally Then
            Return "Fail: (ExtractSevenZipFiles) SevenZip file compression is not supported; a valid 7z.dll library is not detected on the local machine [Extracting '" & ContainerPath & "']."
        End If

        RecordCollection = _CurCompressionSet.Records

        'Ensure the records are present
        If RecordCollection Is Nothing Then Return "Fail: (ExtractSevenZipFiles) compression records collection is empty for container '" & ContainerPath & "'"
        If RecordCollection.Count < 1 Then Return "Pass"

        SevenZipBase.SetLibraryPath(My.Settings.SevenZipLibraryPath)

        'create the extract object
        Src7z = New SevenZipExtractor(ContainerPath)

        'Extract the files listed in the current compression set
        Using Src7z
            Src7z.PreserveDirectoryStructure = True
            Src7z.ExtractFiles(_CurCompressionSet.DestBasePath, _CurCompressionSet.FileIndexArray)

        End Using
        Return "Pass"
    Catch ex As Exception
        Return "Fail: (ExtractSevenZipFiles) Could not extract or copy a file from container '" & ContainerPath & "' due to error: " & ex.Message & "; NO files will be extracted from this container"
    End Try
End Function

Private Function ExtractZipFiles(ByVal ContainerPath As String) As String

    Dim ts As TimeSpan
    Dim ZipStream As New StringWriter
    Dim ExtractedFileDateUTC As DateTime

    'CurrentFileRecord holds the record of the file currently being extracted from the zip
    Dim CurrentFileRecord As New KeyValuePair(Of String, FileRecord), LastFileRecord As KeyValuePair(Of String, FileRecord)
    LastFileRecord = New KeyValuePair(Of String, FileRecord)("Start", Nothing)

    Dim ZipEx As Ionic.Zip.ZipFile = Nothing

    Dim RecordCollection As Dictionary(Of String, FileRecord)

    Try

        RecordCollection = _CurCompressionSet.Records

        'return immediately with an error message if RecordCollection object is nothing.  This is a fail safe test that should never be needed since the CompressionSets collection should never contain a null or empty _CurCompressionSet.Records object
        If RecordCollection Is Nothing Then Return "Fail: (ExtractZipFiles) compression records collection is empty for container '" & ContainerPath & "'"
        If RecordCollection.Count < 1 Then Return "Pass"

        'create the zip reader file
        'if the file does not exist, or it is not a zip file, or if an error occurs while initializing the file for extraction, a system exception will be thrown - the function should catch these all at once and return an error string
        ZipEx = ZipFile.Read(ContainerPath, New ReadOptions With {.StatusMessageWriter = ZipStream})

        ZipEx.ExtractExistingFile = ExtractExistingFileAction.OverwriteSilently

        For Each CurrentFileRecord In RecordCollection

            'check if the file in the zip file is encrypted
            If ZipEx.Item(CurrentFileRecord.Key).UsesEncryption Then
                Return "Fail: Could not extract file '" & CurrentFileRecord.Key & "' from container '" & ContainerPath & "'; the file is encrypted"
            End If

            'remove the ReadOnly attribute of the extracted file
            With ZipEx.Item(CurrentFileRecord.Key)
                .Attributes = .Attributes And Not FileAttributes.ReadOnly
                .Extract(CurrentFileRecord.Value.DestBasePath, ExtractExistingFileAction.OverwriteSilently)
            End With
            'Get the last date modified of the file currently extracted from the Zip file
            ExtractedFileDateUTC = File.GetLastWriteTimeUtc(CurrentFileRecord.Value.DestFullPath)
            ts = ExtractedFileDateUTC - CurrentFileRecord.Value.FileDateUTC 'files from a Zip container are timezone corrected
            If ts.Ticks <> 0 Then File.SetLastWriteTimeUtc(CurrentFileRecord.Value.DestFullPath, ExtractedFileDateUTC.AddTicks(-ts.Ticks))

        Next

        Return "Pass"
    Catch exp As NullReferenceException
        Return "Fail: Could not extract file '" & CurrentFileRecord.Key & "' from container '" & ContainerPath & "'; file could not be found; NO files will be extracted from this container"
    Catch ex As Exception
        Return "Fail: Could not extract file '" & CurrentFileRecord.Key & "' from container '" & ContainerPath & "' due to error: " & ex.Message & "; NO files will be extracted from this container"
    Finally
        If ZipEx IsNot Nothing Then ZipEx.Dispose()
        ZipEx = Nothing
    End Try


End Function

Private Sub InitializeExceptions(ByVal MirrorExceptions As List(Of String))

    Dim ExistingPath As String = ""
    Dim Wildcard As String = ""

    If ExceptionFolders Is Nothing Then
        ExceptionFolders = New Dictionary(Of String, String)(New PathKeyComparer)
    Else : ExceptionFolders.Clear()
    End If
    If ExceptionFoldersWC Is Nothing Then
        ExceptionFoldersWC = New SortedList(Of String, String)(New PathKeyComparer)
    Else : ExceptionFoldersWC.Clear()
    End If

    'always add some exceptions (these are hard-coded "sort of" system changes that are set by the rom-buidler build process) to the comma separated string list for mirroring exceptions
    ExceptionFolders.Add("c:\", "")
    If Environment.SystemDirectory <> "" Then ExceptionFoldersWC.Add(Path.GetDirectoryName(Environment.SystemDirectory), "")

    'add any user specified exceptions to the comma separated string list for mirroring exceptions
    If MirrorExceptions IsNot Nothing Then
        For Each p As String In MirrorExceptions
            If p.StartsWith("[") Then

            ElseIf p.EndsWith("*") Then 'c:\Program Files (x86)\Crossover\*
                Wildcard = Mid(p, 1, p.Length - 1)
                If Not ExceptionFoldersWC.TryGetValue(Wildcard, ExistingPath) Then ExceptionFoldersWC.Add(Wildcard, "") 'a match means that the correction is already present in the dictionary - e.g. if the user adds 'c:\' but, since c:\ is already included, the user input is redundant
            Else
                If ExceptionFolders.TryGetValue(p, ExistingPath) = False Then ExceptionFolders.Add(p, "")
            End If

        Next
    End If

End Sub

Private Sub SupplementExceptions(ByVal MirrorExceptions As List(Of String))

    Dim path As String = ""
    Dim WildCard As String = ""

    If ExceptionFolders Is Nothing Then : InitializeExceptions(MirrorExceptions) : Exit Sub : End If
    If MirrorExceptions Is Nothing Then Exit Sub
    If MirrorExceptions.Count < 1 Then Exit Sub

    For Each p As String In MirrorExceptions
        If p.StartsWith("[") Then

        ElseIf p.EndsWith("*") Then
            WildCard = Mid(p, 1, p.Length - 1)
            If Not ExceptionFoldersWC.TryGetValue(WildCard, path) Then ExceptionFoldersWC.Add(WildCard, "") 'a match means that the correction is already present in the dictionary - e.g. if the user adds 'c:\' but, since c:\ is already included, the user input is redundant
        Else
            If ExceptionFolders.TryGetValue(p, path) = False Then ExceptionFolders.Add(p, "")
        End If
    Next

End Sub

Private Function ValidateZipFile(ByVal ResourceRec As FileRecord) As String


    With ResourceRec


        If Not Ionic.Zip.ZipFile.IsZipFile(.SourceFullPath) Then
            If _IgnoreInvalidCompressedFiles Then
                _Messages.Add("Warn: (Build Source Catalog) file '" & .SourceFullPath & "' is not a valid Zip file; its contents will be ignored")
                Return "Fail: '" & .SourceFullPath & "' is not a valid zip File; it's contents will be ignored"
            Else
                _Messages.Add("Warn: (Build Source Catalog) file '" & .SourceFullPath & "' is not a valid Zip file; source catalog cannot be built")
                Throw New IO.InvalidDataException("File '" & .SourceFullPath & "' is not a valid Zip file; source catalog cannot be built")
            End If
        Else : Return "Pass"
        End If


    End With

End Function

Private Function ValidateSevenZipFile(ByVal ResourceRec As FileRecord, ByRef Zip7 As SevenZipExtractor) As String

    Dim CompressionMethod As String = ""
    Dim ErrString As String = ""

    With ResourceRec

        Try
            If Not My.Settings.SevenZipSupportedLocally Then
                ErrString = "The ResourceList contains the SevenZip file '" & .SourceFullPath & "'; however a library for extracting .7z files (7z.dll) is not detected on the local machine."
                If _IgnoreInvalidCompressedFiles Then
                    _Messages.Add("Warn: (Build Source Catalog): " & ErrString & " this file and its contents will be ignored")
                    Return "Fail: " & ErrString
                Else
                    Throw New NotSupportedException("Fail: " & ErrString)
                End If
            End If

            Zip7 = New SevenZip.SevenZipExtractor(.SourceFullPath)
            If Zip7.Check Then
                Return "Pass"

            Else
                'if it's not a valid Zip file, maybe it's a Zip file that's encrypted

                For Each prop As SevenZip.ArchiveProperty In Zip7.ArchiveProperties
                    If prop.Name = "Method" Then CompressionMethod = CStr(prop.Value) : Exit For
                Next
                If CompressionMethod.Contains("AES") Then
                    ErrString = "File '" & .SourceFullPath & "' is an encrypted 7Zip file; encrypted container files are not supported; "
                    Throw New IO.InvalidDataException()
                Else
                    Throw New IO.InvalidDataException()
                End If

            End If
        Catch ex As Exception

            If Zip7 IsNot Nothing Then Zip7.Dispose()
            If ErrString = "" Then ErrString = "file '" & .SourceFullPath & "' is not a valid 7Zip file; "
            If _IgnoreInvalidCompressedFiles Then
                _Messages.Add("Warn: (Build Source Catalog): " & ErrString & "its contents will be ignored")
                Return "Fail: " & ErrString
            Else
                _Messages.Add("Fail: (Build Source Catalog) file '" & ErrString & "source catalog cannot be built")
                Throw New IO.InvalidDataException("Fail: " & ErrString & "source catalog cannot be built")
            End If

        End Try
    End With

End Function

Private Function ValidateCABFile(ByVal CabExtractor As Extract, ByVal ResourceRec As FileRecord) As String

    'verify the file is valid
    Dim ch As Extract.kHeaderInfo = Nothing

    With ResourceRec 'the file is known to be invalid if the call to .IsFileCabinet returns false

        If Not CabExtractor.IsFileCabinet(.SourceFullPath, ch) Then

            If _IgnoreInvalidCompressedFiles Then
                _Messages.Add("Warn: (Build Source Catalog) file '" & .SourceFullPath & "' is not a valid Cab file; its contents will be ignored")
                Return "Fail: (Build Source Catalog) file '" & .SourceFullPath & "' is not a valid Cab file; its contents will be ignored"
            Else
                _Messages.Add("Fail: (Build Source Catalog) file '" & .SourceFullPath & "' is not a valid Cab file; source catalog cannot be built")
                Throw New IO.InvalidDataException("File '" & .SourceFullPath & "' is not a valid Cab file; source catalog cannot be built")
            End If

        End If
        'if the cabinet is part of a set then it has a next or previous cabinet


        If ch.b_HasNext OrElse ch.b_HasPrevious Then
            'we do not support this type of cabinet at this time
            If _IgnoreInvalidCompressedFiles Then
                _Messages.Add("Warn: (Build Source Catalog) CAB file '" & .SourceFullPath & "' is part of a CAB file set (not currently supported); its contents will be ignored")
                Return "Fail: (Build Source Catalog) CAB file '" & .SourceFullPath & "' is part of a CAB file set (not currently supported); its contents will be ignored"
            Else
                _Messages.Add("Fail: (Build Source Catalog) CAB file '" & .SourceFullPath & "' is part of a CAB file set (not currently supported); source catalog cannot be built")
                Throw New NotSupportedException("File '" & .SourceFullPath & "' is part of a Cab file set (not currently supported); source catalog cannot be built")
            End If
        End If

    End With

    Return "Pass"

End Function

Private Sub CopyFile(ByVal rec As FileRecord, ByVal results As ComparisonResults)

    Dim sP As String = rec.SourceFullPath

    Try
        File.Copy(sP, rec.DestFullPath, True)
    Catch exp As System.ArgumentNullException
        results.AddMessage("Fail: The file path is null (nothing)")
    Catch exp As System.IO.FileNotFoundException
        results.AddMessage("Fail: File '" & sP & "' cannot be copied to " & rec.DestFullPath & " - the source file cannot be found.")
    Catch exp As System.ArgumentException
        results.AddMessage("Fail: File '" & sP & "' cannot be copied to " & rec.DestFullPath & " - the destination path is a zero-length string, contains only white space, or contains one or more invalid characters as defined by GetInvalidPathChars.")
    Catch exp As System.IO.DirectoryNotFoundException
        results.AddMessage("Fail: File '" & sP & "' cannot be copied to " & rec.DestFullPath & " - The destination path is invalid, (for example, it is on an unmapped drive).")
    Catch exp As System.NotSupportedException
        results.AddMessage("Fail: File '" & sP & "' cannot be copied to " & rec.DestFullPath & " - The destination path is in an invalid format.")
    Catch exp As System.IO.PathTooLongException
        results.AddMessage("Fail: File '" & sP & "' cannot be copied to " & rec.DestFullPath & " - A path, file name, or both exceed the system-defined maximum length. For example, on Windows-based platforms, paths must be less than 248 characters, and file names must be less than 260 characters. ")
    Catch exp As System.UnauthorizedAccessException
        results.AddMessage("Fail: File '" & sP & "' cannot be copied to " & rec.DestFullPath & " - The caller does not have the required permission, the path is a directory, or the file is Read-Only")
    Catch exp As System.IO.IOException
        results.AddMessage("Fail: File '" & sP & "' cannot be copied to " & rec.DestFullPath & " - The specified file is in use. -or- There is an open handle on the file, and the operating system is Windows XP or earlier. This open handle can result from enumerating directories and files. ")
    Catch exp As Exception
        results.AddMessage("Fail: File '" & sP & "' cannot be copied to " & rec.DestFullPath & " - " & exp.Message)
    End Try

End Sub

Private Sub DeleteFile(ByVal Path As String, ByRef results As ComparisonResults)

    Try
        File.Delete(Path)
    Catch exp As System.ArgumentNullException
        results.AddMessage("Fail: The file path is null (nothing)")
    Catch exp As System.ArgumentException
        results.AddMessage("Fail: File '" & Path & "' cannot be deleted - the path is a zero-length string, contains only white space, or contains one or more invalid characters as defined by GetInvalidPathChars.")
    Catch exp As System.IO.DirectoryNotFoundException
        results.AddMessage("Fail: File '" & Path & "' cannot be deleted - The specified path is invalid, (for example, it is on an unmapped drive).")
    Catch exp As System.NotSupportedException
        results.AddMessage("Fail: File '" & Path & "' cannot be deleted - path is in an invalid format.")
    Catch exp As System.IO.PathTooLongException
        results.AddMessage("Fail: File '" & Path & "' cannot be deleted - The specified path, file name, or both exceed the system-defined maximum length. For example, on Windows-based platforms, paths must be less than 248 characters, and file names must be less than 260 characters. ")
    Catch exp As System.UnauthorizedAccessException
        results.AddMessage("Fail: File '" & Path & "' cannot be deleted - The caller does not have the required permission, the path is a directory, or the file is Read-Only")
    Catch exp As System.IO.IOException
        results.AddMessage("Fail: File '" & Path & "' cannot be deleted - The specified file is in use. -or- There is an open handle on the file, and the operating system is Windows XP or earlier. This open handle can result from enumerating directories and files. ")
    Catch exp As Exception
        results.AddMessage("Fail: File '" & Path & "' cannot be deleted - " & exp.Message)
    End Try

End Sub

Private Function FetchCABFileInfo(ByVal k_Info As Extract.kCabinetFileInfo) As Boolean

    Dim fr As FileRecord

    With k_Info

        If Not IsWithinFolder(_CurContainerDestBasePath, _CurContainerDestBasePath & .s_SubFolder & .s_File) Then
            _Messages.Add("Warn: (Build Source Catalog) entry '" & .s_SubFolder & .s_File & "' in container '" & _CurContainerFileName & "' resolves to a path outside the destination folder '" & _CurContainerDestBasePath & "'; it will be ignored")
            Return False
        End If

        fr = New FileRecord(.s_File, _CurContainerSourceFolderPath, _CurContainerDestBasePath & .s_SubFolder, .k_Time, .s32_Size, FileStatusType.Initialized, True, .s_SubFolder, _CurContainerFileName, False, -1, False)
        AddRecord(fr, FileStatusType.Same)

    End With

    Return False

End Function

Private Shared Function IsWithinFolder(ByVal BasePath As String, ByVal CandidatePath As String) As Boolean
    Try
        Dim FullBase As String = System.IO.Path.GetFullPath(BasePath)
        If Not FullBase.EndsWith(System.IO.Path.DirectorySeparatorChar) Then FullBase &= System.IO.Path.DirectorySeparatorChar
        Dim FullCandidate As String = System.IO.Path.GetFullPath(CandidatePath)
        If Not FullCandidate.EndsWith(System.IO.Path.DirectorySeparatorChar) Then FullCandidate &= System.IO.Path.DirectorySeparatorChar
        Return FullCandidate.StartsWith(FullBase, StringComparison.OrdinalIgnoreCase)
    Catch ex As Exception
        Return False
    End Try
End Function

Private Function ExtractTargetFilesFromCab(ByVal k_Info As Extract.kCabinetFileInfo) As Boolean

    'this function should return true if the file is a record of a file that should be added to the destination filesystem via a copy file operation
    'else, if the file is not flagged for copy with the _SubFolderPath value, then don't add it to the list of extracted files

    Dim fr As FileRecord = Nothing

    With k_Info
        If _CurCompressionSet.Records.TryGetValue(.s_SubFolder & .s_File, fr) Then
            Return True
        End If
    End With
    Return False

End Function

Private Shared Function SerializeFileCatalog(ByVal Location As String, ByVal Cat As FileCatalog) As String
    Dim ErrorStr As String
    Dim CatalogFile As IO.FileStream
    If File.Exists(Location) Then
        CatalogFile = New IO.FileStream(Location, FileMode.Truncate) 'truncate overwrites of all contents
    Else : CatalogFile = New IO.FileStream(Location, FileMode.Create)
    End If

    Dim BinaryFmt As New BinaryFormatter

    ErrorStr = "Pass"

    Try

        'write the object to disk
        BinaryFmt.Serialize(CatalogFile, Cat)

    Catch exp As SerializationException
        ErrorStr = "Fail: Serialization Failed due to error: " & exp.Message
    Finally
        If CatalogFile IsNot Nothing Then CatalogFile.Close()
    End Try

    Return ErrorStr

End Function

Private Shared Function DeserializeFileCatalog(ByVal Path As String, ByRef Cat As FileCatalog) As String
    Dim BinaryFmt As BinaryFormatter
    Dim CatalogFile As New FileStream(Path, FileMode.Open) 'open the file for reading
    Try

        BinaryFmt = New BinaryFormatter With {.Binder = New CatalogBinder}
        Cat = CType(BinaryFmt.Deserialize(CatalogFile), FileCatalog)
        Return "Pass"

    Catch exp As SerializationException
        Return "Fail: Deserialization Failed due to error: " & exp.Message
    Finally
        If CatalogFile IsNot Nothing Then CatalogFile.Close()
    End Try

End Function

End Class
