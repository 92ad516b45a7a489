// Stand-in for the CabLib cabinet library, which no package registry serves. It has only what
// CrossoverLib calls: it reads the cabinet's header and file list itself and hands the
// decompression to Debian's cabextract.
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Text;

namespace CabLib
{
    public class Extract
    {
        public struct kHeaderInfo
        {
            public bool b_HasPrevious;
            public bool b_HasNext;
        }

        public struct kCabinetInfo
        {
        }

        public struct kCabinetFileInfo
        {
            public string s_SubFolder; // folder inside the cabinet, ending in "\" or empty
            public string s_File;
            public DateTime k_Time;
            public int s32_Size;
        }

        public delegate bool delBeforeCopyFile(kCabinetFileInfo k_Info);
        public event delBeforeCopyFile evBeforeCopyFile;

        const ushort PrevCabinet = 1, NextCabinet = 2;

        public bool IsFileCabinet(string s_CabFile, ref kHeaderInfo k_HeaderInfo)
        {
            try
            {
                using (var reader = new BinaryReader(File.OpenRead(s_CabFile)))
                {
                    ushort flags, count;
                    ReadHeader(reader, out flags, out count);
                    k_HeaderInfo.b_HasPrevious = (flags & PrevCabinet) != 0;
                    k_HeaderInfo.b_HasNext = (flags & NextCabinet) != 0;
                    return true;
                }
            }
            catch (Exception)
            {
                return false;
            }
        }

        // Raises evBeforeCopyFile for each file and extracts those for which the handler returns true.
        public void ExtractFile(string s_CabFile, string s_Folder)
        {
            var selected = new List<string>();
            foreach (var entry in ReadFiles(s_CabFile))
            {
                var handler = evBeforeCopyFile;
                if (handler != null && handler(entry))
                    selected.Add(entry.s_SubFolder + entry.s_File);
            }
            if (selected.Count == 0) return;

            string temp = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
            try
            {
                Run("cabextract", "-q -d \"" + temp + "\" \"" + Native(s_CabFile) + "\"");
                foreach (string name in selected)
                {
                    string source = Path.Combine(temp, Native(name));
                    string target = Path.Combine(Native(s_Folder), Native(name));
                    Directory.CreateDirectory(Path.GetDirectoryName(target));
                    File.Copy(source, target, true);
                    File.SetLastWriteTimeUtc(target, File.GetLastWriteTimeUtc(source));
                }
            }
            finally
            {
                if (Directory.Exists(temp)) Directory.Delete(temp, true);
            }
        }

        static string Native(string path)
        {
            return path.Replace('\\', Path.DirectorySeparatorChar);
        }

        static void Run(string program, string arguments)
        {
            var info = new ProcessStartInfo(program, arguments) { UseShellExecute = false, RedirectStandardError = true };
            using (var process = Process.Start(info))
            {
                string error = process.StandardError.ReadToEnd();
                process.WaitForExit();
                if (process.ExitCode != 0) throw new IOException(program + " failed: " + error);
            }
        }

        // Reads the fixed header; returns the offset of the first file entry.
        static uint ReadHeader(BinaryReader reader, out ushort flags, out ushort count)
        {
            if (Encoding.ASCII.GetString(reader.ReadBytes(4)) != "MSCF") throw new InvalidDataException("no cabinet signature");
            reader.ReadBytes(12);
            uint filesOffset = reader.ReadUInt32();
            reader.ReadBytes(6);
            reader.ReadUInt16(); // folders
            count = reader.ReadUInt16();
            flags = reader.ReadUInt16();
            return filesOffset;
        }

        static List<kCabinetFileInfo> ReadFiles(string cabFile)
        {
            var files = new List<kCabinetFileInfo>();
            using (var reader = new BinaryReader(File.OpenRead(cabFile)))
            {
                ushort flags, count;
                reader.BaseStream.Position = ReadHeader(reader, out flags, out count);
                for (int i = 0; i < count; i++)
                {
                    int size = reader.ReadInt32();
                    reader.ReadBytes(6); // folder offset and index
                    ushort date = reader.ReadUInt16(), time = reader.ReadUInt16();
                    reader.ReadUInt16(); // attributes
                    var name = new List<byte>();
                    for (byte b = reader.ReadByte(); b != 0; b = reader.ReadByte()) name.Add(b);
                    string full = Encoding.UTF8.GetString(name.ToArray()).Replace('/', '\\');
                    int slash = full.LastIndexOf('\\') + 1;
                    files.Add(new kCabinetFileInfo
                    {
                        s_SubFolder = full.Substring(0, slash),
                        s_File = full.Substring(slash),
                        s32_Size = size,
                        k_Time = new DateTime(1980 + (date >> 9), (date >> 5) & 15, date & 31, time >> 11, (time >> 5) & 63, (time & 31) * 2)
                    });
                }
            }
            return files;
        }
    }
}
