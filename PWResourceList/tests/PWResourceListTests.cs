/*
 * Runs each add-in method in a separate PWHost process through a Session, which xUnit builds fresh
 * for every test and deletes in Dispose. A test seeds documents, sets and resource lists in the
 * datasource and runs the host with answers for the dialogs it expects. It then checks the host's
 * printed results, the files in the working folder, the synced copies under /tmp/PROJ, the values
 * in Mono's registry files and the datasource file the host updated.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Security.Cryptography;
using System.Text;
using System.Threading;
using System.Xml.Linq;
using Xunit;

// Each job runs through the example host, as ProjectWise would call the add-in.
public class PWResourceListTests : IDisposable
{
    readonly Session session = new Session();
    /// <summary>
    /// An empty answer list, for runs in which no window has to be answered.
    /// </summary>
    static readonly string[] None = new string[0];

    public void Dispose()
    {
        session.Dispose();
    }

    static void Run(string program, string arguments, string folder)
    {
        // Output is read to the end before waiting, so a tool that writes a lot cannot block on a
        // full pipe; a nonzero exit fails the test.
        using (Process tool = Process.Start(new ProcessStartInfo(program, arguments) { UseShellExecute = false, WorkingDirectory = folder, RedirectStandardOutput = true }))
        {
            tool.StandardOutput.ReadToEnd();
            tool.WaitForExit();
            Assert.Equal(0, tool.ExitCode);
        }
    }

    // A settings file encrypted as RegManConsole's Decryption.DecryptXML reads it.
    void RegmanDocument(int id, string name, string value)
    {
        // Registers the document with empty content, then replaces its stored file (named id
        // followed by name) with the encrypted bytes.
        session.Document(id, name, "");
        // One REG_SZ setting, Name under HKCU\Software\PWTest. The value is inserted as given, so
        // it must hold no XML markup characters.
        byte[] plain = Encoding.UTF8.GetBytes("<RegSettings><Setting><RegKeyLoc>HKCU\\Software\\PWTest</RegKeyLoc><RegKeyName>Name</RegKeyName><RegKeyVal>" + value +
            "</RegKeyVal><RegKeyType>REG_SZ</RegKeyType><UpdateFlag>ADD;EDIT;</UpdateFlag></Setting></RegSettings>");
        using (Aes aes = Aes.Create())
            File.WriteAllBytes(session.Root + "/store/" + id + name, aes.CreateEncryptor(new byte[32], new byte[16]).TransformFinalBlock(plain, 0, plain.Length));
    }

    // It runs for a second, so the progress form is up a while, and writes more than a pipe holds.
    void ExecuteDocument(int id)
    {
        // Once copied out, the script sits in the Design folder, so its appended line lands in the
        // rich project's folder, which is where Executions looks.
        session.Document(id, "run.sh", "#!/bin/sh\nsleep 1\nhead -c 200000 /dev/zero\necho ran >> \"$(dirname \"$0\")/../ran.log\"\n");
        // Runs in the store folder, so the stored copy is executable before any copy-out.
        Run("chmod", "+x " + id + "run.sh", session.Root + "/store");
    }

    int Executions()
    {
        string log = session.Root + "/work/ds/" + session.Rich + "/ran.log";
        // No log means no runs yet; each run adds one line.
        return File.Exists(log) ? File.ReadAllLines(log).Length : 0;
    }

    [Fact]
    public void CopyOutFilesFromXMLCopiesOutAppliesRegistryAndSyncs()
    {
        string pack = session.Root + "/pack";
        Directory.CreateDirectory(pack + "/sub");
        File.WriteAllText(pack + "/top.txt", "top");
        File.WriteAllText(pack + "/sub/inner.txt", "inner");
        session.Document(2, "notes.txt", "notes");
        RegmanDocument(3, "regs.xml", "from regs");
        session.Document(4, "pack.cab", "");
        Run("gcab", "-c ../store/4pack.cab top.txt sub/inner.txt", pack);
        ExecuteDocument(5);
        session.Document(6, "survey.sdr", "sdr");
        session.Document(7, "B10045.xls", "xls");
        // Entries are document|order|type|mode. B10045.xls comes first in the file but has Order
        // 6.
        session.ResourceList(1, "7|6|Other|", "2|1|Other|", "3|2|RegmanXML|", "4|3|CAB|", "5|4|Execute|EveryTime", "6|5|Other|");
        int black = -1;
        // Watches for the progress form on another thread, because Host blocks until the process
        // ends.
        var looker = new Thread(() => black = Session.BlackPixels("ResourceList"));
        looker.Start();

        Assert.Contains("CopyOutFilesFromXML: True", session.Host(None, "CopyOutFilesFromXML 2 1"));
        looker.Join();
        // The progress form shows its labels: unpainted, each is a black box of 360 by 20.
        Assert.InRange(black, 0, 3600);

        var list = XDocument.Load(session.Work + "Project.resourcelist");
        // The written list follows the source list's element sequence, not the Order values.
        Assert.Equal(new[] { "B10045.xls", "notes.txt", "regs.xml", "pack.cab", "run.sh", "survey.sdr" },
            list.Root.Elements("Document").Select(d => (string)d.Element("Local").Attribute("FileName")));
        XElement notes = list.Root.Elements("Document").Elements("Local").First(l => (string)l.Attribute("FileName") == "notes.txt");
        // The destination is built from SystemDrive \tmp, PROJ and the rich project path, which is
        // where Dest points.
        Assert.Equal("\\tmp\\PROJ\\" + session.Rich + "\\Design\\", (string)notes.Attribute("FileDestinationLocation"));
        Assert.Equal("Relative;proj", (string)notes.Attribute("Mode"));
        Assert.Equal("notes", File.ReadAllText(session.Work + "notes.txt"));
        Assert.Equal("string:from regs", session.Registry("Software\\PWTest", "Name"));
        string sdr = "/SDR=\"\\tmp\\PROJ\\" + session.Rich + "\\Design\\survey.sdr\"";
        // The xls path is the working Design folder written with backslashes.
        string xls = "/PROJXLS=\"" + (session.Root + "/work/ds/" + session.Rich + "/Design/").Replace('/', '\\') + "B10045.xls\"";
        // The expected value joins the synced sdr path, the working xls path and the project
        // number B10045.
        Assert.Equal("string:" + sdr + " " + xls + " /projnum=\"B10045\"", session.Registry("Software\\EVROVEX HILL\\ProjectWise\\acad", "CommandLine"));
        // The EveryTime script ran once in this single call.
        Assert.Equal(1, Executions());
        Assert.Equal("notes", File.ReadAllText(session.Dest + "notes.txt"));
        // The CAB's contents are unpacked into the synced folder, with their sub folder kept.
        Assert.Equal("inner", File.ReadAllText(session.Dest + "sub/inner.txt"));
        Assert.Equal("top", File.ReadAllText(session.Dest + "top.txt"));
    }

    [Fact]
    public void ExecuteDocumentsRunByMode()
    {
        ExecuteDocument(2);
        session.ResourceList(1, "2|1|Execute|FirstTime");

        session.Host(None, "CopyOutFilesFromXML 2 1");
        session.Host(None, "CopyOutFilesFromXML 2 1");
        // FirstTime ran the script only on the first of the two calls.
        Assert.Equal(1, Executions());

        // A second list, document 8, holds the same script as EveryTime and runs it again.
        session.ResourceList(8, "2|1|Execute|EveryTime");
        session.Host(None, "CopyOutFilesFromXML 2 8");
        Assert.Equal(2, Executions());
    }

    [Fact]
    public void CopyOutDocumentsByMode()
    {
        session.Document(2, "first.txt", "first");
        session.Document(3, "every.txt", "every");
        session.ResourceList(1, "2|1|CopyOut|FirstTime", "3|2|CopyOut|EveryTime");
        string defaultFolder = session.Root + "/work/ds/" + session.Rich + "/Design/";

        session.Host(None, "CopyOutFilesFromXML 2 1");
        File.WriteAllText(defaultFolder + "first.txt", "kept!");
        // first.txt gets new text but keeps the stored file's write time; every.txt only gets new
        // text.
        File.SetLastWriteTimeUtc(defaultFolder + "first.txt", File.GetLastWriteTimeUtc(session.Root + "/store/2first.txt"));
        File.WriteAllText(defaultFolder + "every.txt", "refreshed");
        session.Host(None, "CopyOutFilesFromXML 2 1");

        // After the second run, the FirstTime copy keeps the local text while the EveryTime copy
        // is copied out again.
        Assert.Equal("kept!", File.ReadAllText(defaultFolder + "first.txt"));
        Assert.Equal("every", File.ReadAllText(defaultFolder + "every.txt"));
    }

    [Fact]
    public void DocumentThatCannotBeCopiedOutAsksWhetherToContinue()
    {
        session.Document(2, "notes.txt", "notes");
        // Document 9 does not exist, so the first entry (named missing.txt) fails before notes.txt
        // is reached.
        session.ResourceList(1, "9|1|Other|", "2|2|Other|");

        // Answering the error box with Tab Return ends the run with False and nothing copied.
        Assert.Contains("CopyOutFilesFromXML: False", session.Host(new[] { "Resource Copy Error|Tab Return" }, "CopyOutFilesFromXML 2 1"));
        Assert.False(File.Exists(session.Work + "notes.txt"));
    }

    [Fact]
    public void PurgeFilesFromXMLDeletesTheCopies()
    {
        session.Document(2, "notes.txt", "notes");
        session.ResourceList(1, "2|1|Other|");
        session.Host(None, "CopyOutFilesFromXML 2 1");
        Assert.True(File.Exists(session.Work + "notes.txt"));

        // Purge reports in a status box, which is answered with Return.
        Assert.Contains("PurgeFilesFromXML: True", session.Host(new[] { "ResourceList Purge status|Return" }, "PurgeFilesFromXML 2 1"));
        Assert.False(File.Exists(session.Work + "notes.txt"));
    }

    [Fact]
    public void ListThatIsNotXmlIsRefused()
    {
        // Document 1, the list itself, holds text that is not XML.
        session.Document(1, "Project.resourcelist", "not xml");

        Assert.Contains("PurgeFilesFromXML: False", session.Host(new[] { "Error|Return" }, "PurgeFilesFromXML 2 1"));
        Assert.Contains("DisplayAndEditResourceList: False", session.Host(new[] { "Error|Return" }, "DisplayAndEditResourceList 2 1"));
        Assert.Contains("CopyOutFilesFromXML: False", session.Host(new[] { "error|Return" }, "CopyOutFilesFromXML 2 1"));
        // None of the three refusals left the list checked out.
        Assert.DoesNotContain("CheckedOut", session.Datasource.ToString());
    }

    [Fact]
    public void CopyOutFilesFromSETCopiesTheMembersAndSyncsThem()
    {
        session.Document(2, "Bridge.dwg", "drawing");
        // The set's owner document is named after the drawing without its extension; set 70 links
        // it to members 4 and 5.
        session.Document(3, "Bridge", "set");
        session.Document(4, "a.txt", "a");
        session.Document(5, "b.txt", "b");
        session.Set(70, 3, 4, 5);

        Assert.Contains("CopyOutFilesFromSET: True", session.Host(None, "CopyOutFilesFromSET 2 2"));

        Assert.Equal("a", File.ReadAllText(session.Work + "a.txt"));
        // The set's list file names the members in member sequence.
        Assert.Equal(new[] { "a.txt", "b.txt" }, XDocument.Load(session.Work + "resourcelistset").Root.Elements("Document").Select(d => (string)d.Element("Local").Attribute("FileName")));
        Assert.Equal("b", File.ReadAllText(session.Dest + "b.txt"));
    }

    [Fact]
    public void CopyOutFilesForC3DSETCopiesTheMembers()
    {
        session.Document(2, "Road.dwg", "drawing");
        // Here the owner's name adds _C3DDS to the drawing's base name.
        session.Document(3, "Road_C3DDS", "set");
        session.Document(4, "surface.xml", "surface");
        session.Set(71, 3, 4);

        Assert.Contains("CopyOutFilesForC3DSET: True", session.Host(None, "CopyOutFilesForC3DSET 2 2"));
        Assert.Equal("surface", File.ReadAllText(session.Work + "surface.xml"));
    }

    [Fact]
    public void ReadAttributesFromXMLWritesTheCustomAttributes()
    {
        // There are two documents numbered 2: this one in project 2, and the attributes file in
        // project 1. Both start as Relative.
        session.Document(2, "notes.txt", "notes", resourceListType: "Relative");
        session.Document(2, "attributes.xml", "<Document><Custom><CustomAttribute Name=\"ResourceListType\">Absolute</CustomAttribute></Custom></Document>", project: 1, resourceListType: "Relative");

        // Document 2 of project 1, not document 2 of project 2.
        Assert.Contains("ReadAttributesFromXML: True", session.Host(None, "ReadAttributesFromXML 1 2"));

        // Only project 1's document changed to Absolute; the values appear in datasource sequence.
        Assert.Equal(new[] { "Relative", "Absolute" }, session.Datasource.Root.Elements("Document").Elements("Attribute").Select(a => a.Value));
    }

    [Fact]
    public void EditorShowsEditsAndChecksInTheList()
    {
        string pack = session.Root + "/pack";
        Directory.CreateDirectory(pack);
        File.WriteAllText(pack + "/top.txt", "top");
        session.Document(2, "notes.txt", "notes");
        session.Document(3, "a.txt", "a");
        session.Document(4, "b.txt", "b");
        session.Document(5, "pack.cab", "");
        Run("gcab", "-c ../store/5pack.cab top.txt", pack);
        // The host opens the editor, adds document 5 while it is open, then tries a second editor.
        // The first answer takes that editor's error box. The clicks then select row 1 and press
        // Remove, select row 3 (pack.cab), lower Order from 3 to 2 with the spinner's lower arrow,
        // press Apply and press Close.
        session.ResourceList(1, "2|1|Other|", "3|2|Other|", "4|3|Other|");

        // Removes notes.txt (row 1), then moves pack.cab (row 3 after that) one place up.
        string output = session.Host(new[] { "ResouceList Error|Return", "ResourceList Editor - Project.resourcelist|mousemove --window {0} 60 40 click 1 sleep 0.5 mousemove --window {0} 510 293 click 1 sleep 1 " +
            "mousemove --window {0} 60 73 click 1 sleep 0.5 mousemove --window {0} 61 298 click 1 sleep 0.5 mousemove --window {0} 398 294 click 1 sleep 1 mousemove --window {0} 510 322 click 1" },
            "DisplayAndEditResourceList 2 1", "WriteDocumentDetailsToXML 2 5", "DisplayAndEditResourceList 2 1");

        Assert.Contains("DisplayAndEditResourceList: True", output);
        Assert.Contains("WriteDocumentDetailsToXML: True", output);
        // The second editor is refused while the first holds the list.
        Assert.Contains("DisplayAndEditResourceList: False", output);
        XElement[] entries = XDocument.Parse(session.Stored(1)).Root.Elements("Document").ToArray();
        // Elements keep their file sequence and only the Orders change: with a=1 and b=2, moving
        // pack.cab to 2 gives a=1, pack.cab=2, b=3.
        Assert.Equal(new[] { "3:1", "4:3", "5:2" }, entries.Select(d => (string)d.Attribute("DocumentNumber") + ":" + (string)d.Attribute("Order")));
        // pack.cab's Type stays CAB through the Apply.
        Assert.Equal("CAB", (string)entries[2].Attribute("Type"));
        Assert.DoesNotContain("CheckedOut", session.Datasource.ToString());

        Assert.Contains("CopyOutFilesFromXML: True", session.Host(None, "CopyOutFilesFromXML 2 1"));
        // A copy-out of the edited list syncs a.txt, b.txt and the CAB's top.txt, but not the
        // removed notes.txt.
        Assert.Equal(new[] { "a.txt", "b.txt", "top.txt" }, Directory.GetFiles(session.Dest).Select(Path.GetFileName).OrderBy(name => name));
    }

    [Fact]
    public void WriteDocumentDetailsToXMLRefusesWithoutAnOpenEditor()
    {
        session.Document(2, "notes.txt", "notes");

        // No editor holds a list, so the call shows an error box and returns False.
        Assert.Contains("WriteDocumentDetailsToXML: False", session.Host(new[] { "ResouceList Error|Return" }, "WriteDocumentDetailsToXML 2 2"));
    }

    [Fact]
    public void ProjectInstructionsAreShownUntilConfirmed()
    {
        // The instructions document lives in project 1, the rich project.
        session.Document(2, "ProjectInstructions", "Wear a helmet.", project: 1);
        string copy = session.Root + "/work/ds/" + session.Rich + "/ProjectInstructions";

        // Escape closes the form without confirming; a status box follows, and no copy is left in
        // the rich folder.
        session.Host(new[] { "Project Instructions|Escape", "ProjectInstructions status|Return" }, "ShowMyProjectInstructions 2 0");
        Assert.False(File.Exists(copy));

        // Return confirms, and the copy then exists.
        session.Host(new[] { "Project Instructions|Return" }, "ShowMyProjectInstructions 2 0");
        Assert.True(File.Exists(copy));

        // With the copy present, this shows no window and returns True.
        Assert.Contains("ShowProjectInstructions: True", session.Host(None, "ShowProjectInstructions 1 2"));
        File.Delete(copy);
        // With the copy removed, the form is shown again; declining it leaves no Copy= text in the
        // datasource.
        session.Host(new[] { "Project Instructions|Escape", "ProjectInstructions status|Return" }, "ShowProjectInstructions 1 2");
        Assert.DoesNotContain("Copy=", session.Datasource.ToString());
    }

    [Fact]
    public void CopyOutGPKFileReturnsTrue()
    {
        // With no documents set up, the call still returns True.
        Assert.Contains("CopyOutGPKFile: True", session.Host(None, "CopyOutGPKFile 2 1"));
    }
}
