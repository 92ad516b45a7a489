/*
 * Builds a fresh root per instance, holding the document store, a bin folder with two binaries
 * copied from the test output, and datasource.xml. Document, Set and ResourceList change the
 * datasource in memory and save it after each change. Host runs PWHost with environment variables
 * pointing it at that root, while a second thread answers its windows in order. Datasource and
 * Stored read the file again, so they see the host's changes. Dispose removes the root and the
 * rich project's folder under /tmp/PROJ.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Threading;
using System.Xml.Linq;
using Xunit;

// A datasource for the ProjectWise stand-in and runs of the example host against it, under Xvfb.
// Projects: 1 the rich project (a unique name, number B10045), 2 "Design" below it. SystemDrive is
// "\tmp", so the synced files land in /tmp/PROJ/<rich>/Design. Message boxes and forms are
// answered through the UI with xdotool.
public sealed class Session : IDisposable
{
    /// <summary>
    /// A unique folder per session.
    /// </summary>
    public readonly string Root = Path.Combine(Path.GetTempPath(), "pw" + Guid.NewGuid().ToString("N"));
    /// <summary>
    /// R followed by eight hex digits. This is the rich project's name and also its folder under
    /// /tmp/PROJ, so sessions do not share synced files.
    /// </summary>
    public readonly string Rich = "R" + Guid.NewGuid().ToString("N").Substring(0, 8);
    /// <summary>
    /// The in-memory copy that the setup methods change and Save writes out; it does not see the
    /// host's writes.
    /// </summary>
    readonly XDocument datasource;

    public Session()
    {
        Directory.CreateDirectory(Root + "/store");
        Directory.CreateDirectory(Root + "/pw/bin");
        // Copies the two binaries from the test output into the bin folder below ProjectWisePath
        // "pw".
        foreach (string file in new[] { "RegManConsole.exe", "ICSharpCode.SharpZipLib.dll" })
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, file), Root + "/pw/bin/" + file);
        datasource = new XDocument(new XElement("Datasource", new XAttribute("Name", "srv:ds"), new XAttribute("WorkingDirectory", "work"), new XAttribute("ProjectWisePath", "pw"),
            new XElement("Project", new XAttribute("Id", 1), new XAttribute("Name", Rich), new XAttribute("Parent", 0), new XAttribute("Rich", "true"),
                new XElement("Property", new XAttribute("Name", "PROJECT_Project_Number"), "B10045"),
                new XElement("Property", new XAttribute("Name", "PROJECT_Project_Name"), "Bridge")),
            new XElement("Project", new XAttribute("Id", 2), new XAttribute("Name", "Design"), new XAttribute("Parent", 1))));
        Save();
    }

    /// <summary>
    /// The working Design folder under the root; Dest is its synced counterpart under /tmp/PROJ.
    /// </summary>
    public string Work { get { return Root + "/work/ds/" + Rich + "/Design/"; } }
    public string Dest { get { return "/tmp/PROJ/" + Rich + "/Design/"; } }
    /// <summary>
    /// Loaded again on each access, so it shows the host's changes.
    /// </summary>
    public XDocument Datasource { get { return XDocument.Load(Root + "/datasource.xml"); } }

    public void Dispose()
    {
        Directory.Delete(Root, true);
        // The synced folder lies outside the root, so it is deleted separately when present.
        if (Directory.Exists("/tmp/PROJ/" + Rich)) Directory.Delete("/tmp/PROJ/" + Rich, true);
    }

    void Save()
    {
        datasource.Save(Root + "/datasource.xml");
    }

    public void Document(int id, string name, string content, int project = 2, string resourceListType = null)
    {
        // The file is stored as id followed by name, so document 2, notes.txt, becomes
        // store/2notes.txt; File holds that path relative to the root.
        File.WriteAllText(Root + "/store/" + id + name, content);
        // Documents default to project 2, and ids are not checked for uniqueness.
        var document = new XElement("Document", new XAttribute("Project", project), new XAttribute("Id", id), new XAttribute("Name", name),
            new XAttribute("FileName", name), new XAttribute("Desc", "about " + name), new XAttribute("Version", "1"), new XAttribute("File", "store/" + id + name));
        if (resourceListType != null) document.Add(new XElement("Attribute", new XAttribute("Name", "ResourceListType"), resourceListType));
        datasource.Root.Add(document);
        Save();
    }

    public void Set(int number, int document, params int[] members)
    {
        datasource.Root.Add(new XElement("Set", new XAttribute("Number", number), new XAttribute("Project", 2), new XAttribute("Document", document),
            members.Select(m => new XElement("Member", new XAttribute("Project", 2), new XAttribute("Document", m)))));
        Save();
    }

    // A resource list document; each entry is "document|order|type|mode" of a document in project 2.
    public void ResourceList(int id, params string[] entries)
    {
        var list = new XElement("ResourceListDocuments");
        // Each entry needs four parts, and fewer throw. For example, "5|4|Execute|EveryTime" gives
        // document 5, Order 4, Type Execute, Mode EveryTime.
        foreach (string[] part in entries.Select(e => e.Split('|')))
        {
            XElement document = datasource.Root.Elements("Document").FirstOrDefault(d => (string)d.Attribute("Id") == part[0]);
            // An id with no document gets the name missing.txt.
            string fileName = document == null ? "missing.txt" : (string)document.Attribute("FileName");
            list.Add(new XElement("Document", new XAttribute("ProjectNumber", 2), new XAttribute("DocumentNumber", part[0]), new XAttribute("DatasourceName", "srv:ds"),
                new XAttribute("ProjectPath", Rich + "\\Design"), new XAttribute("RichProject", "true"), new XAttribute("Mode", part[3]),
                new XAttribute("Order", part[1]), new XAttribute("Type", part[2]),
                new XElement("General", new XElement("GeneralAttribute", new XAttribute("Name", "FileName"), fileName))));
        }
        // The list itself becomes a document named Project.resourcelist in project 2.
        Document(id, "Project.resourcelist", list.ToString());
    }

    public string Stored(int id)
    {
        // When two documents share an id, the first added is read; an unknown id throws.
        return File.ReadAllText(Root + "/" + (string)Datasource.Root.Elements("Document").First(d => (int)d.Attribute("Id") == id).Attribute("File"));
    }

    // Runs the host; each answer is "window title|keys", or "window title|xdotool commands" where {0}
    // is the window, given in the order the windows appear.
    public string Host(string[] answers, params string[] arguments)
    {
        // The first argument names the datasource and matches its Name attribute.
        var info = new ProcessStartInfo(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PWHost.exe"), "srv:ds " + string.Join(" ", arguments))
        {
            UseShellExecute = false, RedirectStandardOutput = true
        };
        info.EnvironmentVariables["PW_DATASOURCE"] = Root;
        // SystemDrive \tmp puts the synced root at /tmp.
        info.EnvironmentVariables["SystemDrive"] = "\\tmp";
        // Setting HOME under the root puts Mono's per-user registry files where Registry reads
        // them.
        info.EnvironmentVariables["HOME"] = Root + "/home";
        info.EnvironmentVariables["MONO_REGISTRY_PATH"] = Root + "/registry";
        var unanswered = new List<string>();
        using (Process host = Process.Start(info))
        {
            // Answers are handled one after another, each waiting for its own window.
            var answerer = new Thread(() =>
            {
                foreach (string answer in answers)
                    if (!Answer(answer.Split('|')[0], answer.Split('|')[1], host)) unanswered.Add(answer);
            });
            answerer.Start();
            // Read asynchronously, so the host cannot stall on a full output pipe while it is
            // awaited.
            var output = host.StandardOutput.ReadToEndAsync();
            bool ended = host.WaitForExit(60000);
            // After 60 seconds the host is killed. The join then lets pending answers give up,
            // since Window stops once the host has exited.
            if (!ended) host.Kill();
            answerer.Join();
            Assert.True(ended, "the host did not end");
            // Any answer whose window never appeared fails the run.
            Assert.Empty(unanswered);
            return output.Result;
        }
    }

    static bool Answer(string title, string keys, Process host)
    {
        string id = Window(title, () => host.HasExited);
        if (id.Length == 0) return false;
        // A second before focusing and half a second after typing give the window time to settle
        // and react.
        Thread.Sleep(1000);
        Xdotool("windowfocus --sync " + id);
        // A {0} in the answer marks raw xdotool commands, with the window id filled in; anything
        // else is a key sequence.
        Xdotool(keys.Contains("{0}") ? string.Format(keys, id) : "key --clearmodifiers " + keys);
        Thread.Sleep(500);
        return true;
    }

    // The id of the window titled title once it appears, or "" after 30 seconds or once ended().
    static string Window(string title, Func<bool> ended)
    {
        // 300 tries at 100 ms apart: about 30 seconds, plus xdotool's own time.
        for (int i = 0; i < 300 && !ended(); i++)
        {
            // The title is anchored at both ends, so only exact matches count, and the first match
            // is used.
            string id = Xdotool("search --name \"^" + title + "$\"").Split('\n')[0].Trim();
            if (id.Length > 0) return id;
            Thread.Sleep(100);
        }
        return "";
    }

    // The black pixels on screen of the window titled title, soon after it appears (an unpainted
    // control is black), or -1 when it does not appear or is gone by then.
    public static int BlackPixels(string title)
    {
        // This wait never ends early.
        string id = Window(title, () => false);
        if (id.Length == 0) return -1;
        Thread.Sleep(300);
        // getwindowgeometry --shell prints KEY=VALUE lines, such as WIDTH=384.
        Dictionary<string, int> geometry = Xdotool("getwindowgeometry --shell " + id).Split('\n').Where(line => line.Contains("="))
            .ToDictionary(line => line.Split('=')[0], line => int.Parse(line.Split('=')[1]));
        // Without geometry, the window has gone.
        if (!geometry.ContainsKey("WIDTH")) return -1;
        using (var shot = new Bitmap(geometry["WIDTH"], geometry["HEIGHT"]))
        {
            using (Graphics graphics = Graphics.FromImage(shot))
                graphics.CopyFromScreen(geometry["X"], geometry["Y"], 0, 0, shot.Size);
            int black = 0;
            // Counts only the pixels that exactly equal opaque black.
            for (int x = 0; x < shot.Width; x++)
                for (int y = 0; y < shot.Height; y++)
                    if (shot.GetPixel(x, y).ToArgb() == Color.Black.ToArgb()) black++;
            return black;
        }
    }

    static string Xdotool(string arguments)
    {
        using (Process tool = Process.Start(new ProcessStartInfo("xdotool", arguments) { UseShellExecute = false, RedirectStandardOutput = true, RedirectStandardError = true }))
        {
            // Reads the output before waiting, as Run does.
            string output = tool.StandardOutput.ReadToEnd();
            tool.WaitForExit();
            return output;
        }
    }

    // "type:value" of a registry value from Mono's files, or null when absent.
    public string Registry(string key, string name)
    {
        // The key is lowercased into a path: Software\PWTest gives
        // CurrentUser/software/pwtest/values.xml.
        string file = Root + "/home/.mono/registry/CurrentUser/" + key.ToLower().Replace('\\', '/') + "/values.xml";
        if (!File.Exists(file)) return null;
        XElement value = XElement.Load(file).Elements("value").FirstOrDefault(v => (string)v.Attribute("name") == name);
        // For example, "string:from regs".
        return value == null ? null : (string)value.Attribute("type") + ":" + value.Value;
    }
}
