Option Compare Text
''' <summary>
''' A class that digests Crossover™ resource information and merges it with Crossover™ source information
''' to ensure that all resources are synchronized on the End User's desktop.
''' </summary>
''' <remarks></remarks>
Public Class ResourceDelta
    'private variables
    Private Messages As List(Of String)
    Private _Extracter As New CabLib.Extract
    Private _ResourceListFolderPath As String
    Private _ResourceListFileName As String
    Private _SrcCatalogFullPath As String
    Private SourceCatalog As FileCatalog
    Private _IgnoreInvalidCompressedFiles As Boolean
    Private _StartupMessages As Boolean
    Public Property IgnoreInvalidCompressedFiles() As Boolean
        Get
            Return _IgnoreInvalidCompressedFiles
        End Get
        Set(ByVal value As Boolean)
            _IgnoreInvalidCompressedFiles = value
        End Set
    End Property
    ''' <summary>
    '''  Generates a Source Delta to Destination Folder operation
    ''' </summary>
    ''' <param name="ResourceDocFullPath">The file name and full path to the Resource Document</param>
    ''' <param name="SourceCatalogFullPath">The file name and full path to a pre-existing Source Catalog or String.Empty to regenerate</param>
    ''' <remarks>Throws 'FileNotFoundException</remarks>
    Public Sub New(ByVal ResourceDocFullPath As String, ByVal SourceCatalogFullPath As String)
        ' Nothing is handled like an empty path: the default catalog is used and no "cannot be
        ' found" warning is raised.
        If SourceCatalogFullPath Is Nothing Then SourceCatalogFullPath = ""
        If Not System.IO.File.Exists(ResourceDocFullPath) Then Throw New System.IO.FileNotFoundException("The Resource file '" + ResourceDocFullPath + "' could not be found")
        _ResourceListFileName = System.IO.Path.GetFileName(ResourceDocFullPath)
        ' The folder always ends in "\" so file names can be appended directly below.
        _ResourceListFolderPath = System.IO.Path.GetDirectoryName(ResourceDocFullPath) + "\"
        ' This list must exist before DetectSevenZipLibrarySupport runs, since that may add a
        ' warning to it.
        Messages = New List(Of String)
        'determine whether 7-Zip support is locally available
        DetectSevenZipLibrarySupport()

        ' A supplied catalog that exists is used as is. Otherwise the default name in the Resource
        ' List folder is chosen even if that file is absent, and a catalog is built there later.
        If System.IO.File.Exists(SourceCatalogFullPath) Then
            'use the source catalog if it exists
            _SrcCatalogFullPath = SourceCatalogFullPath
        Else
            'look for a pre-existing source catalog in the venue of the Resource List
            If SourceCatalogFullPath <> "" Then
                Messages.Add("Warn: The source catalog '" + SourceCatalogFullPath + "' cannot be found; if a source catalog exists at the default location, this will be used instead")
                ' Warnings gathered before the first Compare are held in Messages and passed on
                ' once through this flag.
                _StartupMessages = True
            End If
            If Not System.IO.File.Exists(_ResourceListFolderPath + My.Resources.SourceCatalogDefaultFileName) Then
                Messages.Add("Warn: No source catalog was found at '" + _ResourceListFolderPath + My.Resources.SourceCatalogDefaultFileName + "'; A new source catalog will be built")
                _StartupMessages = True
            End If
            _SrcCatalogFullPath = _ResourceListFolderPath + My.Resources.SourceCatalogDefaultFileName
        End If
    End Sub
    ''' <summary>
    ''' Compares the source to the destination based on criteria established within
    ''' the Resource File where the file source designation is "ROOTRELATIVE", "PROGRAMFILESFOLDERRELATIVE",
    ''' "COMMONFILESFOLDERRELATIVE", "TEMPFOLDERRELATIVE", "WINDOWSFOLDERRELATIVE" and ""DESKTOPFOLDERRELATIVE"
    ''' </summary>
    ''' <param name="Results">Gets a ComparisonResults object whose sets are populated and messages</param>
    ''' <param name="CompareOnly">Gets or Sets a value to indicate that only a check needs to be made</param>
    ''' <returns>'Pass' on successful completion, otherwise a failure message or the value
    ''' returned by FileCatalog.CompareToDestination() so the caller can interpret the results.</returns>
    ''' <remarks></remarks>
    Public Function Compare(ByRef Results As ComparisonResults, ByVal CompareOnly As Boolean, ByVal MirrorSubFolders As Boolean, ByVal MirrorExceptions As List(Of String)) As String
        Dim ResourceCatalog As ResourceCatalog = Nothing
        Dim LastResourceCatalog As ResourceCatalog = Nothing

        Dim MessageStatus As String
        Dim ReturnValue As String = ""
        Try
            'Reset the operator message list
            Results.Clear()
            ' The flag is cleared after the copy and Messages is emptied next, so startup warnings
            ' reach only the first Compare's results.
            If _StartupMessages Then
                Results.AppendMessages(Messages)
                _StartupMessages = False
            End If
            Messages.Clear()
            If Not System.IO.File.Exists(_ResourceListFolderPath + _ResourceListFileName) Then
                ReturnValue = "Fail: Resource Catalog cannot be found"
                Results.AddMessage(ReturnValue)
                Return ReturnValue 'abort
            End If
            'read the Resource List from the Resource Delta xml file
            ResourceCatalog.Open(CatalogStorageType.Xml, _ResourceListFolderPath + _ResourceListFileName, ResourceCatalog)
            ' Catalog messages start with "Pass", "Warn" or "Fail", and the first four characters
            ' choose the branch. Mid(..., 7) skips the six-character "Fail: " prefix, so "Fail:
            ' bad file" gives "bad file".
            ReturnValue = Mid(ResourceCatalog.LastMessage, 1, 4)
            Select Case ReturnValue
                Case "Fail"
                    ReturnValue = "Fail: Failure while opening Resource Catalog: " + Mid(ResourceCatalog.LastMessage, 7) 'prepend "Fail:" to update the call stack
                    Results.AddMessage(ReturnValue)
                    Return ReturnValue 'cannot open the resources specified for this label; abort
                Case "Warn"
                    Results.AddMessage(ResourceCatalog.LastMessage)
            End Select
            ' When a saved catalog exists it is compared with the one just read. The current
            ' catalog is written to the default resource catalog file whenever they differ, the
            ' saved one cannot be read, or its version is not current.
            If System.IO.File.Exists(_ResourceListFolderPath + My.Resources.ResourceCatalogDefaultFileName) Then
                'read the Last Resource Catalog
                ResourceCatalog.Open(CatalogStorageType.Binary, _ResourceListFolderPath + My.Resources.ResourceCatalogDefaultFileName, LastResourceCatalog)
                'verify that the Last Resource Catalog was successfully read
                If LastResourceCatalog.LastMessage.StartsWith("Fail") Then
                    'Unexpected failure to open the existing
                    'resource catalog; generate a warning and don't compare
                    Results.AddMessage("Warn: An existing resource catalog could not be loaded for comparison due to error: " + Mid(LastResourceCatalog.LastMessage, 7) + _
                        ". If this problem persists, please contact a ZENDADEX Design developer regarding 'CrossOver LAST RESOURCE CATALOG xov files'. This problem will not prevent files" + _
                        " from being synchronized but may impact performance")
                    'don't compare the two but set the change so that 'Resource Catalog.xov" will be refreshed
                    ResourceCatalog.SetDirty()
                    ResourceCatalog.ResourceListPath = _ResourceListFolderPath + My.Resources.ResourceCatalogDefaultFileName
                    ResourceCatalog.SaveAs(_ResourceListFolderPath + My.Resources.ResourceCatalogDefaultFileName)
                    'compare only compatible versions, and show an appropriate message
                ElseIf LastResourceCatalog.CatalogVersion = My.Resources.ResourceCatalogCurrentVersion Then
                    'both are the same version - compare
                    ReturnValue = ResourceCatalog.CompareTo(LastResourceCatalog, True)
                    ResourceCatalog.ResourceListPath = _ResourceListFolderPath + My.Resources.ResourceCatalogDefaultFileName
                    ' A failed comparison still saves the current catalog; only its error text is
                    ' reported, as a warning.
                    If ResourceCatalog.Status <> FileStatusType.Same Then
                        If ReturnValue <> "Pass" Then
                            Results.AddMessage("Warn: The persisted resource could not be compared due to error " + Mid(ReturnValue, 7))
                        End If
                        ResourceCatalog.SaveAs(_ResourceListFolderPath + My.Resources.ResourceCatalogDefaultFileName)
                    End If
                Else
                    'incompatible version of the existing
                    'resource catalog; tag this one as the one to be updated
                    ResourceCatalog.SetDirty()
                    ResourceCatalog.ResourceListPath = _ResourceListFolderPath + My.Resources.ResourceCatalogDefaultFileName
                    ResourceCatalog.SaveAs(_ResourceListFolderPath + My.Resources.ResourceCatalogDefaultFileName)
                End If
            Else
                'Is the first pass
                ResourceCatalog.ResourceListPath = _ResourceListFolderPath + My.Resources.ResourceCatalogDefaultFileName
                ' With no saved catalog, the current one is always written so the next run has
                ' something to compare against.
                ResourceCatalog.SaveAs(_ResourceListFolderPath + My.Resources.ResourceCatalogDefaultFileName)
            End If
            'step 1: look for a catalog
            ReturnValue = FileCatalog.Open(CatalogType.Source, SourceCatalog, _SrcCatalogFullPath, MirrorExceptions)
            SourceCatalog.IgnoreInvalidCompressedFiles = _IgnoreInvalidCompressedFiles
            ' The source catalog is kept only when it opened with neither warning nor failure and
            ' has the current version. Anything else leads to a rebuild from the resource catalog.
            MessageStatus = Mid(ReturnValue, 1, 4)
            'check to see if it is OK to proceed with the current source catalog
            If MessageStatus <> "Warn" AndAlso MessageStatus <> "Fail" _
            AndAlso SourceCatalog.CatalogVersion = My.Resources.SourceCatalogCurrentVersion Then
                GoTo ValidateSource 'This file is compatible
            End If
            'Not compatible - log a warning and create a new source catalog so no code is broken
            If MessageStatus = "Warn" OrElse MessageStatus = "Fail" Then
                Results.AddMessage("Warn: An existing master source file catalog could not be loaded for comparison due to error: " + Mid(ReturnValue, 7) + _
                ". If this problem persists, please contact a ZENDADEX Design developer regarding 'CrossOver LAST MASTER FILE CATALOG xov files'. This problem will not prevent files" + _
                " from being synchronized but may impact performance")
            End If
            'the version is incompatible or there is a warning; create a compatible version
            SourceCatalog = New FileCatalog
            SourceCatalog.IgnoreInvalidCompressedFiles = _IgnoreInvalidCompressedFiles
            ' Build adds its notes to Messages. They are copied to Results and cleared so later
            ' notes are not reported twice.
            ReturnValue = SourceCatalog.Build(ResourceCatalog, MirrorExceptions, Messages)
            Results.AppendMessages(Messages)
            Messages.Clear()
            If ReturnValue = "Pass" Then
                'the catalog has been built
                'save the catalog for comparison next time
                ReturnValue = SourceCatalog.SaveAs(_SrcCatalogFullPath)
                If ReturnValue = "Pass" Then
                    ' Both branches skip ValidateSource, since the catalog was just built from the
                    ' current resource catalog.
                    GoTo MoveToPass
                Else
                    Results.AddMessage("Warn: Source Catalog could not be saved - " + Mid(ReturnValue, 7))
                    GoTo MoveToPass
                End If
            Else
                Results.AddMessage(ReturnValue)
                Return ReturnValue
            End If
ValidateSource:
            'step 2: verify that the master source database is in agreement with the current Resource List
            If SourceCatalog.ValidateResourceList(_ResourceListFolderPath + My.Resources.ResourceCatalogDefaultFileName) Then
                'the source is in agreement with the current destination file check against the file system
            Else
                'the catalog is not in agreement with the resource list for one or more reasons
                '1. There has been a change in versioning (for database schema in which case a new file must
                '   be generated
                '2. There is a change in files listed and the round-tripped delta between files (project to 
                '   retrieved from MOSS and back to project) has made two lists that are not perfectly in 
                '   agreement
                '3. The information in the file is invalid in some unexpected way
                'generate a new source
                ReturnValue = SourceCatalog.Build(ResourceCatalog, MirrorExceptions, Messages)
                Results.AppendMessages(Messages)
                Messages.Clear()
                ' Only Build's result is kept in ReturnValue, and it decides at MoveToPass whether
                ' the run continues.
                SourceCatalog.SaveAs(_SrcCatalogFullPath)
            End If
MoveToPass:
            ' Anything other than a "Pass" result stops the run before the destination comparison.
            If Mid(ReturnValue, 1, 4) <> "Pass" Then
                Results.AddMessage(ReturnValue)
                Return ReturnValue 'Resource does not exist or cannot be opened. Expose the error reported
            End If

            'step 3: now compare this catalog against the file system and generate result
            'check to ensure that it's pretty much OK to go for sync
            ReturnValue = SourceCatalog.CompareToDestination(Not CompareOnly, Results)
            ' A non-"Pass" result is logged and also returned as is, so the caller can interpret
            ' the value from CompareToDestination.
            If ReturnValue <> "Pass" Then
                'Success in that if means that the other files can be compared
                'when the Update is called. Only if the Update fails will be abort the update
                Results.AddMessage(ReturnValue)
            End If
        Catch ex As Exception
            ' The exception text is returned but not added to the messages in Results.
            ReturnValue = "Fail: (ResourceDelta Compare): Comparison failed due to error: " & ex.Message
        Finally
            'make sure the next comparison will be done by "throwing away" the last resource catalog
            If ReturnValue <> "Pass" AndAlso System.IO.File.Exists(_ResourceListFolderPath + My.Resources.ResourceCatalogDefaultFileName) Then
                System.IO.File.Delete(_ResourceListFolderPath + My.Resources.ResourceCatalogDefaultFileName)
            End If
        End Try
        Return ReturnValue
    End Function
    Private Sub DetectSevenZipLibrarySupport()
        Dim FileLocation As String = System.Reflection.Assembly.GetExecutingAssembly.CodeBase
        Dim uriBuilder As UriBuilder = New UriBuilder(FileLocation)
        Dim fileLocal As String = Uri.UnescapeDataString(uriBuilder.Path)
        Dim Path As String = System.IO.Path.GetDirectoryName(fileLocal)
        'Does a Windows 7 (64-bit system have a 7-zip dll in the startup path)
        'or has the user provided a path to 7z.dll located in their Program Files (x86) folder Does the user have a 7-zip dll locally?
        If System.IO.File.Exists(Windows.Forms.Application.StartupPath + "\7z.dll") Then
            My.Settings.SevenZipSupportedLocally = True
            My.Settings.SevenZipLibraryPath = Windows.Forms.Application.StartupPath + "\7z.dll"
        ElseIf System.IO.File.Exists(My.Settings.SevenZipStandardDefaultPath) Then
            'or is 7-Zip installed at its standard path?
            My.Settings.SevenZipSupportedLocally = True
            My.Settings.SevenZipLibraryPath = My.Settings.SevenZipStandardDefaultPath
        ElseIf System.IO.File.Exists(My.Settings.SevenZipPowerArchiverDefaultPath) Then
            'or is there a user-supplied path to PowerArchiver installed on Program Files (x86)?
            My.Settings.SevenZipSupportedLocally = True
            My.Settings.SevenZipLibraryPath = My.Settings.SevenZipPowerArchiverDefaultPath
        Else
            'no other is supported
            Messages.Add("Warn: A SevenZip library (7z.dll) is not detected; compressed 7z files cannot be uncompressed. if there are .7z file in the Resource List, an exception will be thrown")
            _StartupMessages = True
            Exit Sub
        End If
    End Sub
End Class
