' Runs the example program, which calls ResourceDelta.Compare, on resource lists and containers
' made here. Paths in the lists are written with "\" as on Windows (the run sets MONO_IOMAP=all).
Public Class ResourceDeltaTests
    Implements IDisposable

    ''' <summary>
    ''' A new GUID folder for each test instance keeps parallel tests from sharing catalogs or
    ''' destinations. Dispose deletes the whole tree.
    ''' </summary>
    Private ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "xov" & Guid.NewGuid.ToString("N"))
    Private ReadOnly Documents As New List(Of String)
    ''' <summary>
    ''' Every source file is stamped with this one local time. Catalog entries and copied files then
    ''' carry matching write times across runs.
    ''' </summary>
    Private ReadOnly FileTime As New DateTime(2024, 1, 2, 3, 4, 6)
    Private Output() As String

    Public Sub New()
        ' src/sub must exist before Source writes "sub/inner.txt" and before the archive tools,
        ' which run in src, read it.
        Directory.CreateDirectory(Root & "/src/sub")
        Directory.CreateDirectory(Root & "/list")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Root, True)
    End Sub

    ''' <summary>
    ''' Forward slashes become backslashes throughout. For example, Root "/tmp/xovX" with Folder
    ''' "dest" gives "\tmp\xovX\dest", and Folder "" gives "\tmp\xovX\".
    ''' </summary>
    Private Function Win(ByVal Folder As String) As String
        Return (Root & "/" & Folder).Replace("/", "\")
    End Function

    ''' <summary>
    ''' The write time is set after the text is written, since writing would otherwise leave the
    ''' current time on the file.
    ''' </summary>
    Private Function Source(ByVal Name As String, ByVal Text As String) As String
        File.WriteAllText(Root & "/src/" & Name, Text)
        File.SetLastWriteTime(Root & "/src/" & Name, FileTime)
        Return Root & "/src/" & Name
    End Function

    ''' <summary>
    ''' Extra is inserted as raw attribute text, such as ExtractFiles="true". Order is the value the
    ''' library checks for repeats.
    ''' </summary>
    Private Sub AddDocument(ByVal Order As Integer, ByVal FileName As String, ByVal Destination As String, Optional ByVal Extra As String = "")
        Documents.Add(String.Format("<Document><Local FileSourceLocation=""{0}"" FileName=""{1}"" FileDestinationLocation=""{2}"" Order=""{3}"" {4}/></Document>",
                                    Win("src"), FileName, Win(Destination), Order, Extra))
    End Sub

    ''' <summary>
    ''' The list file is rewritten from all documents added so far. A document added after a run is
    ''' therefore seen by the next run as a changed list. Booleans format as "True" or "False",
    ''' which CBool in the example accepts. Output(0) is the return value, because the example
    ''' prints it first.
    ''' </summary>
    Private Function Run(Optional ByVal CompareOnly As Boolean = False, Optional ByVal Ignore As Boolean = False, Optional ByVal Exceptions As String = "") As String
        File.WriteAllText(Root & "/list/list.xml", "<ResourceListDocuments>" & String.Join("", Documents) & "</ResourceListDocuments>")
        Output = Example(String.Format("""{0}"" {1} {2} {3}", Win("list/list.xml"), CompareOnly, Ignore, Exceptions)).Split(New Char() {Chr(10)}, StringSplitOptions.RemoveEmptyEntries)
        Return Output(0)
    End Function

    ' Starts the example program, which prints the return value, the result sets and the messages.
    Private Function Example(ByVal Arguments As String) As String
        ' The example executable is expected in the same folder as the test assembly.
        Dim Info As New ProcessStartInfo(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CrossoverExample.exe"), Arguments) With
            {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        Using Started As Process = Process.Start(Info)
            ' Standard output is read to the end before standard error. An unhandled exception
            ' from the example appears in the error text, which MissingResourceListThrows looks
            ' for.
            Dim Text As String = Started.StandardOutput.ReadToEnd() & Started.StandardError.ReadToEnd()
            Started.WaitForExit()
            Return Text
        End Using
    End Function

    ''' <summary>
    ''' A line "Missing: \tmp\xovX\dest\a.txt" with Status "Missing" gives "dest\a.txt". The slashes
    ''' are normalized first, then the Win("") root prefix is removed. Names keep the printed order,
    ''' which is the sorted order of the result set.
    ''' </summary>
    Private Function Found(ByVal Status As String) As String
        Dim Names As New List(Of String)
        For Each Line As String In Output
            If Line.StartsWith(Status & ": ") Then Names.Add(Line.Substring(Status.Length + 2).Replace("/", "\").Replace(Win(""), ""))
        Next
        Return String.Join(",", Names)
    End Function

    ''' <summary>
    ''' The joined text includes the return value and every result line as well as the messages, so
    ''' Contains checks match any of them.
    ''' </summary>
    Private Function Messages() As String
        Return String.Join(vbLf, Output)
    End Function

    ''' <summary>
    ''' Standard output is read to the end before WaitForExit, so a full pipe cannot stall the tool.
    ''' A nonzero exit code fails the test.
    ''' </summary>
    Private Sub Tool(ByVal Program As String, ByVal Arguments As String)
        Dim Info As New ProcessStartInfo(Program, Arguments) With {.UseShellExecute = False, .WorkingDirectory = Root & "/src", .RedirectStandardOutput = True}
        Using Started As Process = Process.Start(Info)
            Started.StandardOutput.ReadToEnd()
            Started.WaitForExit()
            Assert.Equal(0, Started.ExitCode)
        End Using
    End Sub

    <Fact>
    Public Sub SyncCopiesMirrorsAndSecondRunFindsAllSame()
        Source("a.txt", "alpha")
        Source("b.txt", "beta")
        AddDocument(1, "a.txt", "dest")
        AddDocument(2, "b.txt", "dest/sub")
        Directory.CreateDirectory(Root & "/dest")
        File.WriteAllText(Root & "/dest/stale.txt", "old")

        ' The first run has no saved catalogs. It reports both listed files as Missing and copies
        ' them. The unlisted stale.txt is reported as Extra and removed.
        Assert.Equal("Pass", Run())
        Assert.Equal("dest\a.txt,dest\sub\b.txt", Found("Missing"))
        Assert.Equal("dest\stale.txt", Found("Extra"))
        Assert.Equal("beta", File.ReadAllText(Root & "/dest/sub/b.txt"))
        Assert.False(File.Exists(Root & "/dest/stale.txt"))
        Assert.True(File.Exists(Root & "/list/Source Catalog.xov"))
        Assert.True(File.Exists(Root & "/list/Last Resource Catalog.xov"))

        ' The second run reuses both saved catalogs and should find every file Same, with no
        ' warnings.
        Assert.Equal("Pass", Run())
        Assert.Equal("dest\a.txt,dest\sub\b.txt", Found("Same"))
        Assert.Equal("", Found("Missing") & Found("Extra") & Found("Different"))
        Assert.DoesNotContain("Warn", Messages())

        ' A lost or damaged source catalog is rebuilt once and used again on the next run.
        For Each Damage As String In {"", "damaged"}
            File.Delete(Root & "/list/Source Catalog.xov")
            ' When Damage is empty, the file is simply left absent. Otherwise it holds text that
            ' cannot be read as a catalog.
            If Damage <> "" Then File.WriteAllText(Root & "/list/Source Catalog.xov", Damage)
            ' The result of this run is not checked. Only its rebuild message and the next run's
            ' reuse of the catalog matter.
            Run()
            Assert.Contains("Completed Source Catalog Build", Messages())
            Assert.Equal("Pass", Run())
            Assert.DoesNotContain("Completed Source Catalog Build", Messages())
            Assert.Equal("dest\a.txt,dest\sub\b.txt", Found("Same"))
        Next

        ' Catalog files that hold anything but a catalog are refused, and both are rebuilt.
        For Each Catalog As String In {"Source Catalog.xov", "Last Resource Catalog.xov"}
            Using Stream As FileStream = File.Create(Root & "/list/" & Catalog)
                ' A System.Version is not a catalog type, so CatalogBinder refuses it while
                ' reading. The error text names the type.
                Call New Runtime.Serialization.Formatters.Binary.BinaryFormatter().Serialize(Stream, New Version(1, 2))
            End Using
        Next
        Assert.Equal("Pass", Run())
        ' This text comes from the branch of Compare that cannot read the last resource catalog.
        ' The next assertion comes from the source catalog path.
        Assert.Contains("resource catalog could not be loaded for comparison due to error: Deserialization Failed due to error: the type 'System.Version'", Messages())
        Assert.Contains("is damaged (Error: Deserialization Failed due to error: the type 'System.Version'", Messages())

        ' "alpha two" has a different length from "alpha", so the file compares Different and is
        ' copied again.
        Source("a.txt", "alpha two")
        Assert.Equal("Pass", Run())
        Assert.Equal("dest\a.txt", Found("Different"))
        Assert.Equal("alpha two", File.ReadAllText(Root & "/dest/a.txt"))
    End Sub

    <Fact>
    Public Sub CompareOnlyLeavesTheDestination()
        Source("a.txt", "alpha")
        AddDocument(1, "a.txt", "dest")
        Directory.CreateDirectory(Root & "/dest")
        File.WriteAllText(Root & "/dest/stale.txt", "old")

        ' CompareOnly still reports Missing and Extra. The assertions below check that nothing is
        ' copied or deleted.
        Assert.Equal("Pass", Run(CompareOnly:=True))
        Assert.Equal("dest\a.txt", Found("Missing"))
        Assert.Equal("dest\stale.txt", Found("Extra"))
        Assert.False(File.Exists(Root & "/dest/a.txt"))
        Assert.True(File.Exists(Root & "/dest/stale.txt"))
    End Sub

    <Fact>
    Public Sub DeleteDirectivesRemoveTheFile()
        Source("a.txt", "alpha")
        Source("old.txt", "old")
        AddDocument(1, "a.txt", "dest")
        ' The expected results treat both suffix forms as delete directives. older.txt has no
        ' source file but is still removed and reported as Extra.
        AddDocument(2, "old.txt!~delete", "dest")
        AddDocument(3, "older.txt!~Del", "dest")
        Directory.CreateDirectory(Root & "/dest")
        File.WriteAllText(Root & "/dest/old.txt", "old")
        File.WriteAllText(Root & "/dest/older.txt", "older")

        Assert.Equal("Pass", Run())
        Assert.Equal("dest\old.txt,dest\older.txt", Found("Extra"))
        Assert.False(File.Exists(Root & "/dest/old.txt"))
        Assert.False(File.Exists(Root & "/dest/older.txt"))
        Assert.True(File.Exists(Root & "/dest/a.txt"))

        ' A later run neither copies a deleted file back nor reports it.
        Assert.Equal("Pass", Run())
        Assert.Equal("dest\a.txt", Found("Same"))
        Assert.Equal("", Found("Missing") & Found("Extra"))
        Assert.DoesNotContain("Fail", Messages())
        Assert.False(File.Exists(Root & "/dest/old.txt"))
    End Sub

    <Fact>
    Public Sub ContainersAreExpandedAndLaterRunsExtractOnlyWhatChanged()
        Source("top.txt", "top")
        Source("sub/inner.txt", "inner")
        ' The upper-case ".ZIP" extension is still extracted, as the folder checks below expect.
        ' The inner entry goes into the "sub" folder of the archive.
        Using Zip As New Ionic.Zip.ZipFile
            Zip.AddFile(Root & "/src/top.txt", "")
            Zip.AddFile(Root & "/src/sub/inner.txt", "sub")
            Zip.Save(Root & "/src/z.ZIP")
        End Using
        Tool("gcab", "-c c.cab top.txt sub/inner.txt")
        Tool("7z", "a -bd s.7z top.txt sub/inner.txt")
        AddDocument(1, "z.ZIP", "z", "ExtractFiles=""true""")
        ' The cab has no ExtractFiles attribute. The run warns about this but still extracts it
        ' into c.
        AddDocument(2, "c.cab", "c")
        AddDocument(3, "s.7z", "s", "ExtractFiles=""true""")
        ' ExtractFiles on a plain text file still passes, and that file is copied to "copy".
        AddDocument(4, "top.txt", "copy", "ExtractFiles=""true""")

        Assert.Equal("Pass", Run())
        Assert.Contains("missing the ExtractFiles attribute", Messages())
        For Each Folder As String In {"z", "c", "s"}
            Assert.Equal("inner", File.ReadAllText(Root & "/" & Folder & "/sub/inner.txt"))
            Assert.Equal("top", File.ReadAllText(Root & "/" & Folder & "/top.txt"))
        Next

        Assert.Equal("Pass", Run())
        Assert.Equal("", Found("Missing") & Found("Different"))

        ' There are three kinds of drift: a deleted file, changed content ("changed" is longer
        ' than "inner"), and an older write time. Each is restored from its container.
        File.Delete(Root & "/c/top.txt")
        File.WriteAllText(Root & "/z/sub/inner.txt", "changed")
        File.SetLastWriteTime(Root & "/s/top.txt", FileTime.AddDays(-1))
        Assert.Equal("Pass", Run())
        Assert.Equal("c\top.txt", Found("Missing"))
        Assert.Equal("s\top.txt,z\sub\inner.txt", Found("Different"))
        Assert.Equal("top", File.ReadAllText(Root & "/c/top.txt"))
        Assert.Equal("inner", File.ReadAllText(Root & "/z/sub/inner.txt"))
        Assert.Equal(FileTime, File.GetLastWriteTime(Root & "/s/top.txt"))
    End Sub

    <Fact>
    Public Sub ContainerNotMarkedForExtractionIsCopiedAsIs()
        Source("top.txt", "top")
        Using Zip As New Ionic.Zip.ZipFile
            Zip.AddFile(Root & "/src/top.txt", "")
            Zip.Save(Root & "/src/z.zip")
        End Using
        AddDocument(1, "top.txt", "plain")
        Assert.Equal("Pass", Run())

        ' The changed list rebuilds the saved source catalog, whose warnings are reported too.
        AddDocument(2, "z.zip", "dest", "ExtractFiles=""false""")
        Assert.Equal("Pass", Run())
        Assert.Contains("'z.zip' is a container file but is not marked for extraction", Messages())
        Assert.True(File.Exists(Root & "/dest/z.zip"))
        Assert.False(File.Exists(Root & "/dest/top.txt"))
    End Sub

    <Theory>
    <InlineData("bad.zip", "not a valid Zip file")>
    <InlineData("bad.cab", "not a valid Cab file")>
    <InlineData("bad.7z", "not a valid 7Zip file")>
    Public Sub InvalidContainerFailsUnlessIgnored(ByVal Name As String, ByVal Reason As String)
        ' The file has a container extension but holds plain text.
        Source(Name, "not a container")
        Source("a.txt", "alpha")
        AddDocument(1, Name, "dest", "ExtractFiles=""true""")
        AddDocument(2, "a.txt", "dest")

        ' Without the ignore option, the invalid container fails the whole run, so a.txt, listed
        ' after it, is never copied.
        Assert.Contains(Reason, Run())
        Assert.False(File.Exists(Root & "/dest/a.txt"))

        ' With the ignore option, the same problem becomes a message and the run passes.
        Assert.Equal("Pass", Run(Ignore:=True))
        Assert.Contains(Reason, Messages())
        Assert.True(File.Exists(Root & "/dest/a.txt"))
    End Sub

    <Fact>
    Public Sub MirrorExceptionsKeepUnlistedFiles()
        Source("a.txt", "alpha")
        AddDocument(1, "a.txt", "keep")
        AddDocument(2, "a.txt", "wild/one")
        AddDocument(3, "a.txt", "other")
        For Each Folder As String In {"keep", "wild/one", "other"}
            Directory.CreateDirectory(Root & "/" & Folder)
            File.WriteAllText(Root & "/" & Folder & "/mine.txt", "mine")
        Next

        ' "keep\" exempts that exact folder. "wild\*" also covers its subfolder "one". Only
        ' other\mine.txt is mirrored away.
        Assert.Equal("Pass", Run(Exceptions:="'" & Win("keep") & "\' '" & Win("wild") & "\*'"))
        Assert.True(File.Exists(Root & "/keep/mine.txt"))
        Assert.True(File.Exists(Root & "/wild/one/mine.txt"))
        Assert.False(File.Exists(Root & "/other/mine.txt"))
        Assert.Equal("other\mine.txt", Found("Extra"))
        Assert.Contains("exception for mirroring", Messages())
    End Sub

    <Fact>
    Public Sub MissingResourceListThrows()
        ' The constructor throws FileNotFoundException for a missing list. The example does not
        ' catch it, so the exception text appears in the output.
        Assert.Contains("FileNotFoundException", Example(Win("list/none.xml")))
    End Sub

    <Theory>
    <InlineData(1, "dest2", "has the order '1'")>
    <InlineData(2, "dest", "has the the path")>
    Public Sub RepeatedOrderOrDestinationFails(ByVal SecondOrder As Integer, ByVal SecondDestination As String, ByVal Reason As String)
        Source("a.txt", "alpha")
        AddDocument(1, "a.txt", "dest")
        AddDocument(SecondOrder, "a.txt", SecondDestination)

        Dim ReturnValue As String = Run()
        Assert.StartsWith("Fail: Failure while opening Resource Catalog", ReturnValue)
        Assert.Contains(Reason, ReturnValue)
        Assert.False(File.Exists(Root & "/dest/a.txt"))
    End Sub
End Class
