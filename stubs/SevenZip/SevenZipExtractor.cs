// Stand-in for SevenZipSharp, which no package registry serves. It has only what CrossoverLib
// calls and hands the real work to Debian's 7-Zip (/usr/bin/7z, package p7zip-full).
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Diagnostics;
using System.Globalization;
using System.IO;

namespace SevenZip
{
    public class SevenZipBase
    {
        internal static string LibraryPath;

        public static void SetLibraryPath(string libraryPath)
        {
            LibraryPath = libraryPath;
        }
    }

    public struct ArchiveFileInfo
    {
        public int Index { get; set; }
        public string FileName { get; set; }
        public bool IsDirectory { get; set; }
        public DateTime LastWriteTime { get; set; }
        public ulong Size { get; set; }
    }

    public struct ArchiveProperty
    {
        public string Name { get; set; }
        public object Value { get; set; }
    }

    public class SevenZipExtractor : SevenZipBase, IDisposable
    {
        readonly string _archive;
        readonly List<ArchiveFileInfo> _files = new List<ArchiveFileInfo>();
        readonly List<ArchiveProperty> _properties = new List<ArchiveProperty>();

        public bool PreserveDirectoryStructure { get; set; }
        public ReadOnlyCollection<ArchiveFileInfo> ArchiveFileData { get { return _files.AsReadOnly(); } }
        public ReadOnlyCollection<ArchiveProperty> ArchiveProperties { get { return _properties.AsReadOnly(); } }

        public SevenZipExtractor(string archiveFullName)
        {
            // SevenZipSharp loads the native 7-Zip library from LibraryPath; this stub only checks
            // that the file exists and then runs the 7z program found on the PATH for listing,
            // testing and extracting.
            if (!File.Exists(LibraryPath)) throw new FileNotFoundException("The 7-Zip library '" + LibraryPath + "' does not exist");
            _archive = Native(archiveFullName);
            PreserveDirectoryStructure = true;
            string output;
            if (Run("l -slt", "", out output) != 0) throw new InvalidDataException("'" + archiveFullName + "' is not a 7-Zip archive");
            bool inFiles = false;
            var entry = new Dictionary<string, string>();
            foreach (string line in (output + "\n\n").Split('\n'))
            {
                string text = line.TrimEnd('\r');
                if (text == "----------") { inFiles = true; continue; }
                int equals = text.IndexOf(" = ");
                if (equals > 0)
                {
                    string name = text.Substring(0, equals), value = text.Substring(equals + 3);
                    if (inFiles) entry[name] = value;
                    else if (name != "Path") _properties.Add(new ArchiveProperty { Name = name, Value = value });
                }
                else if (text == "" && inFiles && entry.ContainsKey("Path"))
                {
                    string attributes, modified, size;
                    entry.TryGetValue("Attributes", out attributes);
                    entry.TryGetValue("Size", out size);
                    entry.TryGetValue("Modified", out modified);
                    _files.Add(new ArchiveFileInfo
                    {
                        Index = _files.Count,
                        FileName = entry["Path"],
                        IsDirectory = (attributes ?? "").StartsWith("D") || (entry.ContainsKey("Folder") && entry["Folder"] == "+"),
                        Size = string.IsNullOrEmpty(size) ? 0 : ulong.Parse(size),
                        LastWriteTime = string.IsNullOrEmpty(modified) ? DateTime.MinValue
                            : DateTime.ParseExact(modified.Substring(0, 19), "yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture, DateTimeStyles.AssumeLocal)
                    });
                    entry.Clear();
                }
            }
        }

        public bool Check()
        {
            string output;
            return Run("t", "", out output) == 0;
        }

        // Extracts the entries with the given indexes; each gets the time that ArchiveFileData shows.
        public void ExtractFiles(string directory, params int[] indexes)
        {
            string temp = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
            try
            {
                string output;
                // Each call unpacks the whole archive into a temporary folder and then copies out
                // the requested entries, whereas SevenZipSharp extracts only the entries whose
                // indexes are given.
                if (Run("x -y", "-o\"" + temp + "\"", out output) != 0) throw new IOException("7z could not extract '" + _archive + "': " + output);
                foreach (int index in indexes)
                {
                    ArchiveFileInfo info = _files[index];
                    string target = Path.Combine(Native(directory), PreserveDirectoryStructure ? info.FileName : Path.GetFileName(info.FileName));
                    if (info.IsDirectory) { Directory.CreateDirectory(target); continue; }
                    Directory.CreateDirectory(Path.GetDirectoryName(target));
                    File.Copy(Path.Combine(temp, info.FileName), target, true);
                    File.SetLastWriteTime(target, info.LastWriteTime);
                }
            }
            finally
            {
                if (Directory.Exists(temp)) Directory.Delete(temp, true);
            }
        }

        /// <summary>
        /// Empty in this stub, since each 7z process has already exited when its call returns;
        /// SevenZipSharp's Dispose releases the archive and library resources the extractor holds.
        /// </summary>
        public void Dispose()
        {
        }

        static string Native(string path)
        {
            return path.Replace('\\', Path.DirectorySeparatorChar);
        }

        int Run(string command, string options, out string output)
        {
            var info = new ProcessStartInfo("7z", command + " " + options + " -p- -- \"" + _archive + "\"")
            {
                UseShellExecute = false, RedirectStandardOutput = true, RedirectStandardError = true, RedirectStandardInput = true
            };
            using (var process = Process.Start(info))
            {
                process.StandardInput.Close();
                output = process.StandardOutput.ReadToEnd() + process.StandardError.ReadToEnd();
                process.WaitForExit();
                return process.ExitCode;
            }
        }
    }
}
