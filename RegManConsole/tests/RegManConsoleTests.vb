' Starts RegManConsole.exe as ProjectWise does, with HOME and MONO_REGISTRY_PATH pointed at a
' temporary folder, and reads the values back from Mono's registry files. Settings files are
' encrypted the way Decryption.DecryptXML reads them (AES, 32 zero key bytes, 16 zero IV bytes).
Public Class RegManConsoleTests
    Implements IDisposable

    ''' <summary>
    ''' Each test instance gets its own folder, named with a GUID in "N" format (32 hex digits, no
    ''' hyphens), so the settings files and both registry trees of one test never mix with
    ''' another's.
    ''' </summary>
    Private ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "regman" & Guid.NewGuid.ToString("N"))
    ''' <summary>
    ''' The log sits beside the test assembly, the same folder Run starts RegManConsole.exe from, so
    ''' it is shared by all tests rather than kept under Root.
    ''' </summary>
    Private ReadOnly LogPath As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "regman_log.xml")

    Public Sub New()
        ' Creating the home subfolder also creates Root itself. The registry folder used for
        ' MONO_REGISTRY_PATH is not made here.
        Directory.CreateDirectory(Root & "/home")
        ' File.Delete does nothing when the file is absent. Clearing the log here means LogTags
        ' sees only entries from this test's own runs.
        File.Delete(LogPath)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The recursive delete removes the settings files and both registry trees. The log outside
        ' Root is left for the next constructor to clear.
        Directory.Delete(Root, True)
    End Sub

    ''' <summary>
    ''' Builds the backslash form the tool is given on its command line. For example, Root
    ''' "/tmp/regmanX" with Name "seed.xml" gives "\tmp\regmanX\seed.xml", and an empty Name gives
    ''' Root followed by a trailing backslash.
    ''' </summary>
    Private Function Win(ByVal Name As String) As String
        Return (Root & "/" & Name).Replace("/", "\")
    End Function

    ' Writes an encrypted settings file; each row is "location|name|value|type|flags".
    Private Function Settings(ByVal Name As String, ByVal ParamArray Rows() As String) As String
        Dim Document As New XElement("RegSettings")
        For Each Row As String In Rows
            ' Every row must have all five parts, because reading Part(4) on a shorter row throws.
            ' An empty part still becomes an empty element. For example, "…|Gone||REG_SZ|DELETE;"
            ' writes an empty RegKeyVal, and "…|Skipped|new|REG_SZ|" writes an empty UpdateFlag.
            Dim Part() As String = Row.Split("|"c)
            Document.Add(New XElement("Setting", New XElement("RegKeyLoc", Part(0)), New XElement("RegKeyName", Part(1)),
                                      New XElement("RegKeyVal", Part(2)), New XElement("RegKeyType", Part(3)), New XElement("UpdateFlag", Part(4))))
        Next
        ' With no rows, this still writes an encrypted, empty RegSettings element;
        ' BadSettingsFilesAreLoggedAsErrors relies on that.
        Encrypt(Name, Text.Encoding.UTF8.GetBytes(Document.ToString))
        Return Win(Name)
    End Function

    Private Sub Encrypt(ByVal Name As String, ByVal Plain() As Byte)
        Using Aes As Security.Cryptography.Aes = Security.Cryptography.Aes.Create
            ' Aes.Create defaults to CBC with PKCS7 padding, so the output is padded to whole
            ' 16-byte blocks. For example, the 7 bytes of "not xml" become 16 bytes.
            Dim Transform = Aes.CreateEncryptor(New Byte(31) {}, New Byte(15) {})
            File.WriteAllBytes(Root & "/" & Name, Transform.TransformFinalBlock(Plain, 0, Plain.Length))
        End Using
    End Sub

    Private Sub Run(ByVal Arguments As String)
        ' All arguments go to the tool as one string wrapped in single quotes. UseShellExecute
        ' must be False for the EnvironmentVariables set below to take effect.
        Dim Info As New ProcessStartInfo(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "RegManConsole.exe"), "'" & Arguments & "'") With {.UseShellExecute = False}
        ' Mono keeps CurrentUser keys under HOME/.mono/registry and the other hives under
        ' MONO_REGISTRY_PATH, which are the two roots Value and KeyExists read.
        Info.EnvironmentVariables("HOME") = Root & "/home"
        Info.EnvironmentVariables("MONO_REGISTRY_PATH") = Root & "/registry"
        Using Started As Process = Process.Start(Info)
            ' The wait has no timeout. Exit code 0 is required even for the bad-file cases, so
            ' failures show up only as log tags.
            Started.WaitForExit()
            Assert.Equal(0, Started.ExitCode)
        End Using
    End Sub

    ' Reads "type:value" of a value from Mono's registry files, or Nothing when it is absent.
    Private Function Value(ByVal Hive As String, ByVal Key As String, ByVal Name As String) As String
        ' Mono stores each key as a lowercased folder path, while the hive name keeps its case.
        ' For example, ("CurrentUser", "Software\Test\Deep") maps to
        ' Root/home/.mono/registry/CurrentUser/software/test/deep.
        Dim Folder As String = If(Hive = "CurrentUser", Root & "/home/.mono/registry/", Root & "/registry/") & Hive & "/" & Key.ToLower.Replace("\", "/")
        If Not File.Exists(Folder & "/values.xml") Then Return Nothing
        ' Value names are matched case-sensitively against the name attribute, and the first match
        ' wins.
        Dim Found = XElement.Load(Folder & "/values.xml").Elements("value").FirstOrDefault(Function(V) V.@name = Name)
        ' Found.Value joins all text inside the element, so a multi-string reads back as its
        ' entries run together, as in "string-array:ab".
        Return If(Found Is Nothing, Nothing, Found.@type & ":" & Found.Value)
    End Function

    Private Function KeyExists(ByVal Hive As String, ByVal Key As String) As Boolean
        ' Only the key's folder is checked, so a key with no values still counts as present.
        Return Directory.Exists(If(Hive = "CurrentUser", Root & "/home/.mono/registry/", Root & "/registry/") & Hive & "/" & Key.ToLower.Replace("\", "/"))
    End Function

    Private Function LogTags() As String
        If Not File.Exists(LogPath) Then Return ""
        ' Tags come back in file order, joined by commas, so callers can test sequences with
        ' Equal, EndsWith or Contains.
        Return String.Join(",", XElement.Load(LogPath).Elements("ENTRY").Select(Function(E) E.Element("TAG").Value))
    End Function

    <Fact>
    Public Sub PwModeAppliesEachFlagToEachHive()
        Run("/debug=false/testing=false/mode=pw/file=" & Settings("seed.xml",
            "HKCU\Software\Test\Deep|Kept|old|REG_SZ|ADD;",
            "HKCU\Software\Test\Deep|Edited|old|REG_SZ|ADD;",
            "HKCU\Software\Test\Deep|Both|old|REG_SZ|ADD;",
            "HKCU\Software\Test\Deep|Gone|old|REG_SZ|ADD;",
            "HKCU\Software\Test\Doomed|Any|x|REG_SZ|ADD;",
            "HKCU\Software\Test\Tool|Kept|x|REG_SZ|ADD;",
            "HKCU\Software\Test\Tool\Tool|Any|x|REG_SZ|ADD;",
            "HKEY_CURRENT_USER\Software\Test\Long|Gone|x|REG_SZ|ADD;"))
        Assert.Equal("string:old", Value("CurrentUser", "Software\Test\Deep", "Kept"))

        ' One row per flag case. ADD leaves an existing value alone, EDIT never creates a value or
        ' key, ADD;EDIT both creates and overwrites, and DELETE with an empty name removes a whole
        ' key. A row with an empty flag does nothing. HKLM, HKCR and HKU map to LocalMachine,
        ' ClassesRoot and Users.
        Run("/debug=false/testing=false/mode=pw/file=" & Settings("regs.xml",
            "HKCU\Software\Test\Deep|Kept|new|REG_SZ|ADD;",
            "HKCU\Software\Test\Deep|Edited|new|REG_SZ|EDIT;",
            "HKCU\Software\Test\Deep|NotThere|new|REG_SZ|EDIT;",
            "HKCU\Software\Test\NoKey|NotThere|new|REG_SZ|EDIT;",
            "HKCU\Software\Test\Deep|Both|new|REG_SZ|ADD;EDIT;",
            "HKCU\Software\Test\Deep|Fresh|new|REG_SZ|ADD;EDIT;",
            "HKCU\Software\Test\Deep|Gone||REG_SZ|DELETE;",
            "HKCU\Software\Test\Doomed|||REG_SZ|DELETE;",
            "HKCU\Software\Test\Tool\Tool|||REG_SZ|DELETE;",
            "HKEY_CURRENT_USER\Software\Test\Long|Gone||REG_SZ|DELETE;",
            "HKCU\Software\Test\Deep|Skipped|new|REG_SZ|",
            "HKLM\Software\Test|Count|42|REG_DWORD|ADD;",
            "HKCR\Test\Classes|Path|%TEMP%|REG_EXPAND_SZ|ADD;",
            "HKU\Test\Users|Big|7|REG_QWORD|ADD;",
            "HKCU\Software\Test\Kinds|Bin|0102ff|REG_BINARY|ADD;",
            "HKCU\Software\Test\Kinds|Multi|a\0b|REG_MULTI_SZ|ADD;"))

        Assert.Equal("string:old", Value("CurrentUser", "Software\Test\Deep", "Kept"))
        Assert.Equal("string:new", Value("CurrentUser", "Software\Test\Deep", "Edited"))
        Assert.Null(Value("CurrentUser", "Software\Test\Deep", "NotThere"))
        Assert.False(KeyExists("CurrentUser", "Software\Test\NoKey"))
        Assert.Equal("string:new", Value("CurrentUser", "Software\Test\Deep", "Both"))
        Assert.Equal("string:new", Value("CurrentUser", "Software\Test\Deep", "Fresh"))
        Assert.Null(Value("CurrentUser", "Software\Test\Deep", "Gone"))
        Assert.False(KeyExists("CurrentUser", "Software\Test\Doomed"))
        Assert.False(KeyExists("CurrentUser", "Software\Test\Tool\Tool"))
        ' Deleting Tool\Tool removes only that subkey; its parent Tool keeps its own value.
        Assert.Equal("string:x", Value("CurrentUser", "Software\Test\Tool", "Kept"))
        Assert.Null(Value("CurrentUser", "Software\Test\Long", "Gone"))
        Assert.Null(Value("CurrentUser", "Software\Test\Deep", "Skipped"))
        Assert.Equal("int:42", Value("LocalMachine", "Software\Test", "Count"))
        Assert.Equal("expand:%TEMP%", Value("ClassesRoot", "Test\Classes", "Path"))
        Assert.Equal("qword:7", Value("Users", "Test\Users", "Big"))
        Assert.Equal("bytearray:AQL/", Value("CurrentUser", "Software\Test\Kinds", "Bin"))
        Assert.Equal("string-array:ab", Value("CurrentUser", "Software\Test\Kinds", "Multi"))
        ' EndsWith is used because the log still holds the seed run's entries ahead of these.
        Assert.EndsWith("I-2-003,I-2-004,I-1-003", LogTags())
    End Sub

    <Fact>
    Public Sub ResourceListAppliesItsRegmanDocumentsInOrder()
        ' Each file's rows are applied once: first's EDIT; finds no value, second's ADD; makes it.
        Settings("first.xml", "HKCU\Software\Order|Last|first|REG_SZ|EDIT;", "HKCU\Software\Order|OnlyFirst|yes|REG_SZ|ADD;")
        Settings("second.xml", "HKCU\Software\Order|Last|second|REG_SZ|ADD;")
        Settings("third.xml", "HKCU\Software\Order|Third|yes|REG_SZ|ADD;")
        Settings("other.xml", "HKCU\Software\Order|Other|yes|REG_SZ|ADD;")
        File.WriteAllText(Root & "/pw.resourcelist", String.Format(
            "<ResourceListDocuments>" &
            "<Document><Local FileSourceLocation=""{0}\"" FileName=""second.xml"" Order=""2"" Type=""RegmanXML""/></Document>" &
            "<Document><Local FileSourceLocation=""{0}\"" FileName=""other.xml"" Order=""3"" Type=""Other""/></Document>" &
            "<Document><Local FileSourceLocation=""{0}\"" FileName=""third.xml"" Order=""4"" Type=""RegmanXML""/></Document>" &
            "<Document><Local FileSourceLocation=""{0}\"" FileName=""first.xml"" Order=""1"" Type=""RegmanXML""/></Document>" &
            "</ResourceListDocuments>", Win("")))

        Run("/debug=false/testing=false/mode=pw/file=" & Win("pw.resourcelist"))

        ' Had the documents run in listed order, second's ADD would come before first's EDIT and
        ' leave "first" here.
        Assert.Equal("string:second", Value("CurrentUser", "Software\Order", "Last"))
        Assert.Equal("string:yes", Value("CurrentUser", "Software\Order", "OnlyFirst"))
        Assert.Equal("string:yes", Value("CurrentUser", "Software\Order", "Third"))
        Assert.Null(Value("CurrentUser", "Software\Order", "Other"))
    End Sub

    <Fact>
    Public Sub OldSyntaxAppliesTheFileLikePwMode()
        ' Comma-separated form with no mode or named fields; the tool still applies the file and
        ' logs I-1-002.
        Run("true,false," & Settings("regs.xml", "HKCU\Software\Old|Name|value|REG_SZ|ADD;"))

        Assert.Equal("string:value", Value("CurrentUser", "Software\Old", "Name"))
        Assert.Contains("I-1-002", LogTags())
    End Sub

    <Fact>
    Public Sub LogKeepsDebugOnlyEntriesForDebugRuns()
        Dim File1 As String = Settings("regs.xml", "HKCU\Software\Log|Name|value|REG_SZ|ADD;")
        Run("/debug=false/testing=false/mode=pw/file=" & File1)
        ' The exact sequence for a non-debug run. The debug run below adds I-2-005, I-2-006,
        ' I-2-007 and I-2-019 between I-2-001 and I-2-003.
        Assert.Equal("I-1-001,I-1-002,I-2-001,I-2-003,I-2-004,I-1-003", LogTags())

        File.Delete(LogPath)
        Run("/debug=true/testing=false/mode=pw/file=" & File1)
        Assert.Equal("I-1-001,I-1-002,I-2-001,I-2-005,I-2-006,I-2-007,I-2-019,I-2-003,I-2-004,I-1-003", LogTags())
    End Sub

    <Fact>
    Public Sub LogStartsAfreshOverItsMaximumSize()
        ' Each entry is 29 characters, so the old log is about 580,000 characters. After the run,
        ' only the new run's tags remain, none of the OLD ones.
        File.WriteAllText(LogPath, "<LOG>" & String.Concat(Enumerable.Repeat("<ENTRY><TAG>OLD</TAG></ENTRY>", 20000)) & "</LOG>")

        Run("/debug=false/testing=false/mode=pw/file=" & Settings("regs.xml", "HKCU\Software\Log|Name|value|REG_SZ|ADD;"))

        Assert.Equal("I-1-001,I-1-002,I-2-001,I-2-003,I-2-004,I-1-003", LogTags())
    End Sub

    <Fact>
    Public Sub BadSettingsFilesAreLoggedAsErrors()
        ' A missing file, an unencrypted file and an empty resource list each log E-2-004 directly
        ' followed by E-2-003. Contains on the joined tags checks both the order and the
        ' adjacency.
        Run("/debug=false/testing=false/mode=pw/file=" & Win("missing.xml"))
        Assert.Contains("E-2-004,E-2-003", LogTags())

        File.Delete(LogPath)
        File.WriteAllText(Root & "/plain.xml", "<RegSettings/>")
        Run("/debug=false/testing=false/mode=pw/file=" & Win("plain.xml"))
        Assert.Contains("E-2-004,E-2-003", LogTags())

        File.Delete(LogPath)
        ' This text decrypts correctly but is not XML, which logs E-2-002, the same tag as a valid
        ' document with no rows.
        Encrypt("notxml.xml", Text.Encoding.UTF8.GetBytes("not xml"))
        Run("/debug=false/testing=false/mode=pw/file=" & Win("notxml.xml"))
        Assert.Contains("E-2-002", LogTags())

        File.Delete(LogPath)
        Run("/debug=false/testing=false/mode=pw/file=" & Settings("empty.xml"))
        Assert.Contains("E-2-002", LogTags())

        File.Delete(LogPath)
        File.WriteAllText(Root & "/none.resourcelist", "<ResourceListDocuments/>")
        Run("/debug=false/testing=false/mode=pw/file=" & Win("none.resourcelist"))
        Assert.Contains("E-2-004,E-2-003", LogTags())
    End Sub

    <Theory>
    <InlineData("master")>
    <InlineData("update")>
    <InlineData("site_locator")>
    Public Sub OtherModesEndAtOnce(ByVal Mode As String)
        ' Even with debug=true, these modes log only I-1-001 and write no key.
        Run("/debug=true/testing=false/mode=" & Mode & "/file=" & Settings("regs.xml", "HKCU\Software\Mode|Name|value|REG_SZ|ADD;"))

        Assert.Equal("I-1-001", LogTags())
        Assert.False(KeyExists("CurrentUser", "Software\Mode"))
    End Sub
End Class
