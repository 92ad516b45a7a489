// Stand-in for PWWrapper, the ProjectWise API that PWResourceList calls; ProjectWise itself cannot
// be had. It keeps a datasource in files: the folder named by the environment variable
// PW_DATASOURCE holds datasource.xml (projects, documents with their attributes, flat sets) and the
// stored files it names. Only the members that PWResourceList and its forms call are here.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using System.Xml.Linq;

public static class PWWrapper
{
    public enum DocumentProperty { Name, Desc, FileName, Version, CreateTime, DMSDate, FileUpdateTime, UpdateTime }
    public enum LinkProperty { ColumnValue }
    public enum LinkDataProperty { ColumnName, ColumnID }
    public enum ObjectTypeForLinkData { Document }
    public enum LinkDataSelectFlags { Record }

    const int KeyColumn = 1, EnvTableId = 1;
    static string _folder;
    static XDocument _datasource;
    static string _lastError = "";
    static List<XElement> _documents = new List<XElement>();
    static List<XElement> _linkRows = new List<XElement>();
    static List<string> _sqlRows = new List<string>();
    static Dictionary<int, string> _pendingUpdates = new Dictionary<int, string>();
    static Dictionary<IntPtr, List<Dictionary<int, int>>> _buffers = new Dictionary<IntPtr, List<Dictionary<int, int>>>();
    static int _nextBuffer;

    // Opens the datasource named by PW_DATASOURCE.
    public static bool aaApi_Initialize(int flags)
    {
        _folder = Environment.GetEnvironmentVariable("PW_DATASOURCE");
        if (string.IsNullOrEmpty(_folder) || !File.Exists(Path.Combine(_folder, "datasource.xml")))
            return Fail("No datasource: PW_DATASOURCE names no folder holding datasource.xml");
        _datasource = XDocument.Load(Path.Combine(_folder, "datasource.xml"));
        return true;
    }

    public static bool ODSInitialize()
    {
        return _datasource != null;
    }

    public static string aaApi_GetLastErrorMessage()
    {
        return _lastError;
    }

    public static int aaApi_GetCurrentUserId()
    {
        // Always 1 in this stub, whoever is running it; ProjectWise returns the id of the user
        // logged in to the datasource.
        return 1;
    }

    // Win32 rules: the length is returned, 0 when unset; the value is copied only when it fits.
    public static uint GetEnvironmentVariable(string lpName, StringBuilder lpBuffer, uint nSize)
    {
        string value = Environment.GetEnvironmentVariable(lpName);
        if (string.IsNullOrEmpty(value)) return 0;
        if (value.Length >= nSize) return (uint)value.Length + 1;
        lpBuffer.Clear().Append(value);
        return (uint)value.Length;
    }

    public static bool SetEnvironmentVar(string name, string value)
    {
        Environment.SetEnvironmentVariable(name, value);
        return true;
    }

    public static string aaApi_GetWorkingDirectory()
    {
        return Folder((string)_datasource.Root.Attribute("WorkingDirectory"));
    }

    public static string GetProjectWisePath()
    {
        return Folder((string)_datasource.Root.Attribute("ProjectWisePath"));
    }

    public static string BuildCopyPath(string datasourceName, string projectPath)
    {
        return aaApi_GetWorkingDirectory() + datasourceName.Split(':').Last() + "\\" + projectPath.Replace('/', '\\').TrimEnd('\\') + "\\";
    }

    public static bool aaApi_GetProjectNamePath(int projectId, bool useDesc, char separator, StringBuilder path, int bufferSize)
    {
        var names = new List<string>();
        for (XElement project = Project(projectId); project != null; project = Project((int)project.Attribute("Parent")))
            names.Insert(0, (string)project.Attribute("Name"));
        if (names.Count == 0) return Fail("Project " + projectId + " does not exist");
        path.Clear().Append(string.Join(separator.ToString(), names));
        return true;
    }

    #region Documents and their copies

    public static int aaApi_SelectDocument(int projectId, int documentId)
    {
        _documents = Documents().Where(d => (int)d.Attribute("Project") == projectId && (int)d.Attribute("Id") == documentId).ToList();
        return _documents.Count;
    }

    public static int aaApi_SelectDocumentsByNameProp(int projectId, string fileName, string name, string description, string version)
    {
        // The description and version arguments are ignored here, so only project, name and file
        // name narrow the selection; ProjectWise also matches on those two properties.
        _documents = Documents().Where(d => (int)d.Attribute("Project") == projectId
            && (name == null || string.Equals((string)d.Attribute("Name"), name, StringComparison.OrdinalIgnoreCase))
            && (fileName == null || string.Equals((string)d.Attribute("FileName"), fileName, StringComparison.OrdinalIgnoreCase))).ToList();
        return _documents.Count;
    }

    public static int aaApi_GetDocumentId(int index)
    {
        return (int)_documents[index].Attribute("Id");
    }

    public static string aaApi_GetDocumentStringProperty(DocumentProperty property, int index)
    {
        if (index >= _documents.Count) return "";
        return (string)_documents[index].Attribute(property.ToString()) ?? "";
    }

    public static bool aaApi_CopyOutDocument(int projectId, int documentId, string workdir, StringBuilder fileName, int bufferSize)
    {
        return Copy(projectId, documentId, workdir, fileName, false);
    }

    public static bool aaApi_GiveOutDocument(int projectId, int documentId, string workdir, StringBuilder fileName, int bufferSize)
    {
        return Copy(projectId, documentId, workdir, fileName, false);
    }

    public static bool aaApi_CheckOutDocument(int projectId, int documentId, string workdir, StringBuilder fileName, int bufferSize)
    {
        return Copy(projectId, documentId, workdir, fileName, true);
    }

    // Stores the checked-out copy as the document's file and releases the checkout.
    public static bool aaApi_CheckInDocument(int projectId, int documentId)
    {
        XElement document = Document(projectId, documentId);
        if (document == null || (string)document.Attribute("CheckedOut") != "true") return Fail("The document is not checked out");
        File.Copy((string)document.Attribute("Copy"), Stored(document), true);
        document.SetAttributeValue("CheckedOut", null);
        Save();
        return true;
    }

    /// <summary>
    /// The userId argument is ignored, and a checkout here is only a flag with no owner, so any
    /// caller can free or check in any checked-out document; ProjectWise ties each checkout to the
    /// user who holds it.
    /// </summary>
    public static bool aaApi_FreeDocument(int projectId, int documentId, int userId)
    {
        XElement document = Document(projectId, documentId);
        if (document == null || (string)document.Attribute("CheckedOut") != "true") return Fail("The document is not checked out");
        document.SetAttributeValue("CheckedOut", null);
        Save();
        return true;
    }

    public static bool aaApi_IsDocumentCopyUpToDate(int projectId, int documentId)
    {
        XElement document = Document(projectId, documentId);
        string copy = document == null ? null : (string)document.Attribute("Copy");
        if (copy == null || !File.Exists(copy)) return false;
        var stored = new FileInfo(Stored(document));
        var local = new FileInfo(copy);
        // Setting a file's time here keeps microseconds only, so times within a second are the same.
        return stored.Length == local.Length && Math.Abs((stored.LastWriteTimeUtc - local.LastWriteTimeUtc).TotalSeconds) < 1;
    }

    public static bool aaApi_PurgeDocumentCopy(int projectId, int documentId, int userId)
    {
        XElement document = Document(projectId, documentId);
        if (document == null) return Fail("Document " + documentId + " does not exist in project " + projectId);
        if ((string)document.Attribute("CheckedOut") == "true") return Fail("The document is checked out");
        string copy = (string)document.Attribute("Copy");
        if (copy != null && File.Exists(copy)) File.Delete(copy);
        document.SetAttributeValue("Copy", null);
        Save();
        return true;
    }

    static bool Copy(int projectId, int documentId, string workdir, StringBuilder fileName, bool checkOut)
    {
        XElement document = Document(projectId, documentId);
        if (document == null) return Fail("Document " + documentId + " does not exist in project " + projectId);
        if ((string)document.Attribute("CheckedOut") == "true") return Fail("The document is checked out");
        if (!File.Exists(Stored(document))) return Fail("The file of document " + documentId + " is missing from the storage area");
        var projectPath = new StringBuilder();
        aaApi_GetProjectNamePath(projectId, false, '\\', projectPath, 2048);
        string folder = string.IsNullOrEmpty(workdir) ? BuildCopyPath((string)_datasource.Root.Attribute("Name"), projectPath.ToString()) : workdir.TrimEnd('\\') + "\\";
        string copy = folder + (string)document.Attribute("FileName");
        Directory.CreateDirectory(folder);
        File.Copy(Stored(document), copy, true);
        File.SetLastWriteTimeUtc(copy, File.GetLastWriteTimeUtc(Stored(document)));
        document.SetAttributeValue("Copy", copy);
        if (checkOut) document.SetAttributeValue("CheckedOut", "true");
        Save();
        fileName.Clear().Append(copy);
        return true;
    }

    #endregion

    #region Data buffers: rich projects, projects and sets

    // Numbers read from a buffer: 1 the rich project's id, 22 the parent, 28 and 31 the rich
    // project's instance and class; 6 and 7 a set member's project and document.
    public static IntPtr aaApi_SelectRichProjectOfFolder(int projectId)
    {
        XElement project = Project(projectId);
        while (project != null && (string)project.Attribute("Rich") != "true")
            project = Project((int)project.Attribute("Parent"));
        if (project == null) return IntPtr.Zero;
        int id = (int)project.Attribute("Id");
        return Buffer(new Dictionary<int, int> { { 1, id }, { 22, (int)project.Attribute("Parent") }, { 28, id }, { 31, EnvTableId } });
    }

    public static IntPtr aaApi_SelectProjectDataBuffer(int projectId)
    {
        XElement project = Project(projectId);
        if (project == null) return IntPtr.Zero;
        return Buffer(new Dictionary<int, int> { { 1, projectId }, { 22, (int)project.Attribute("Parent") } });
    }

    public static IntPtr aaApi_SelectSetDataBuffer(int setNumber)
    {
        XElement set = _datasource.Root.Elements("Set").FirstOrDefault(s => (int)s.Attribute("Number") == setNumber);
        if (set == null) return IntPtr.Zero;
        return Buffer(set.Elements("Member").Select(m => new Dictionary<int, int> { { 6, (int)m.Attribute("Project") }, { 7, (int)m.Attribute("Document") } }).ToArray());
    }

    public static int aaApi_DmsDataBufferGetCount(IntPtr buffer)
    {
        return _buffers.ContainsKey(buffer) ? _buffers[buffer].Count : 0;
    }

    public static int aaApi_DmsDataBufferGetNumericProperty(IntPtr buffer, int property, int index)
    {
        int value;
        return _buffers[buffer][index].TryGetValue(property, out value) ? value : 0;
    }

    public static void aaApi_DmsDataBufferFree(IntPtr buffer)
    {
        _buffers.Remove(buffer);
    }

    static IntPtr Buffer(params Dictionary<int, int>[] rows)
    {
        var handle = new IntPtr(++_nextBuffer);
        _buffers[handle] = rows.ToList();
        return handle;
    }

    #endregion

    #region Rich project properties

    public static IntPtr aaOApi_LoadInstanceByIds(int instanceId, int classId, int flags)
    {
        XElement project = Project(instanceId);
        return project == null || classId != EnvTableId ? IntPtr.Zero : Buffer(new Dictionary<int, int> { { 1, instanceId } });
    }

    // Attribute ids number the distinct rich project property names, from 1.
    public static int GetAttrIDFromName(string name)
    {
        return PropertyNames().IndexOf(name) + 1;
    }

    public static bool aaOApi_GetInstanceAttrStrValue(IntPtr instance, int attributeId, int index, StringBuilder value, int bufferSize)
    {
        XElement project = Project(aaApi_DmsDataBufferGetNumericProperty(instance, 1, 0));
        List<string> names = PropertyNames();
        if (project == null || attributeId < 1 || attributeId > names.Count) return Fail("No such attribute");
        XElement property = project.Elements("Property").FirstOrDefault(p => (string)p.Attribute("Name") == names[attributeId - 1]);
        if (property == null) return Fail("The project has no attribute " + names[attributeId - 1]);
        value.Clear().Append(property.Value);
        return true;
    }

    static List<string> PropertyNames()
    {
        return _datasource.Root.Elements("Project").Elements("Property").Select(p => (string)p.Attribute("Name")).Distinct().ToList();
    }

    #endregion

    #region Document attributes (link data); column 1 is the key, holding the document's id

    public static bool aaApi_GetEnvTableInfoByProject(int projectId, ref int designIndex, ref int envTableId, ref int keyColumnId)
    {
        if (Project(projectId) == null) return Fail("Project " + projectId + " does not exist");
        envTableId = EnvTableId;
        keyColumnId = KeyColumn;
        return true;
    }

    public static int aaApi_SelectLinks(int projectId, int documentId)
    {
        _linkRows = Documents().Where(d => (int)d.Attribute("Project") == projectId && (int)d.Attribute("Id") == documentId).ToList();
        return _linkRows.Count;
    }

    public static string aaApi_GetLinkStringProperty(LinkProperty property, int index)
    {
        return (string)_linkRows[index].Attribute("Id");
    }

    public static int aaApi_SelectLinkDataByObject(int tableId, ObjectTypeForLinkData objectType, int projectId, int documentId,
                                                   string where, ref int columnCount, int[] columnIds, LinkDataSelectFlags flags)
    {
        // The table, where clause, requested columns and flags are all ignored: the selection is
        // always the document's own row with every attribute column, whereas ProjectWise filters
        // rows and columns by them.
        aaApi_SelectLinks(projectId, documentId);
        columnCount = Columns().Count;
        return _linkRows.Count;
    }

    public static string aaApi_GetLinkDataColumnStringProperty(LinkDataProperty property, int column)
    {
        return Columns()[column];
    }

    public static int aaApi_GetLinkDataColumnNumericProperty(LinkDataProperty property, int column)
    {
        return column + 1;
    }

    public static string aaApi_GetLinkDataColumnValue(int row, int column)
    {
        if (column == 0) return (string)_linkRows[row].Attribute("Id");
        XElement attribute = _linkRows[row].Elements("Attribute").FirstOrDefault(a => (string)a.Attribute("Name") == Columns()[column]);
        return attribute == null ? "" : attribute.Value;
    }

    public static void aaApi_FreeLinkDataUpdateDesc()
    {
        _pendingUpdates.Clear();
    }

    public static bool aaApi_UpdateLinkDataColumnValue(int tableId, int columnId, string value)
    {
        if (columnId <= KeyColumn || columnId > Columns().Count) return Fail("No such column");
        _pendingUpdates[columnId] = value;
        return true;
    }

    // Writes the pending column values to the row of the preceding selection whose key column holds keyValue.
    public static bool aaApi_UpdateLinkData(int tableId, int keyColumnId, string keyValue)
    {
        XElement document = _linkRows.FirstOrDefault(d => (string)d.Attribute("Id") == keyValue);
        if (document == null || keyColumnId != KeyColumn) return Fail("No attribute record " + keyValue);
        foreach (var update in _pendingUpdates)
        {
            string name = Columns()[update.Key - 1];
            XElement attribute = document.Elements("Attribute").FirstOrDefault(a => (string)a.Attribute("Name") == name);
            if (attribute == null) document.Add(attribute = new XElement("Attribute", new XAttribute("Name", name)));
            attribute.Value = update.Value;
        }
        _pendingUpdates.Clear();
        Save();
        return true;
    }

    static List<string> Columns()
    {
        var columns = new List<string> { "a_attrno" };
        columns.AddRange(Documents().Elements("Attribute").Select(a => (string)a.Attribute("Name")).Distinct());
        return columns;
    }

    #endregion

    #region SQL: the dms_doc queries on flat sets

    // Answers "SELECT o_projectno,o_itemno,o_setno FROM dms_doc where o_settype = 2 [and o_projectno = N]
    // and o_itemname = 'name'" from the sets: the set document's project and id, and the set number.
    public static int aaApi_SqlSelect(string sql, IntPtr columns, ref int columnCount)
    {
        // Unlike ProjectWise, which runs the statement against the datasource's database, this
        // stub only recognizes the one query shape by pattern matching; any other statement sets
        // the error and returns -1 without running.
        _sqlRows.Clear();
        Match name = Regex.Match(sql, @"o_itemname\s*=\s*'((?:[^']|'')*)'");
        Match project = Regex.Match(sql, @"o_projectno\s*=\s*(\d+)");
        if (!Regex.IsMatch(sql, @"o_settype\s*=\s*2") || !name.Success) { Fail("Unsupported query"); return -1; }
        foreach (XElement set in _datasource.Root.Elements("Set"))
        {
            XElement document = Document((int)set.Attribute("Project"), (int)set.Attribute("Document"));
            if (document == null || !string.Equals((string)document.Attribute("Name"), name.Groups[1].Value.Replace("''", "'"), StringComparison.OrdinalIgnoreCase)) continue;
            if (project.Success && (string)set.Attribute("Project") != project.Groups[1].Value) continue;
            _sqlRows.Add((string)set.Attribute("Project") + "|" + (string)set.Attribute("Document") + "|" + (string)set.Attribute("Number"));
        }
        columnCount = 3;
        return _sqlRows.Count;
    }

    public static string aaApi_SqlSelectGetData(int row, int column)
    {
        return _sqlRows[row].Split('|')[column];
    }

    #endregion

    static IEnumerable<XElement> Documents()
    {
        return _datasource.Root.Elements("Document");
    }

    static XElement Document(int projectId, int documentId)
    {
        return Documents().FirstOrDefault(d => (int)d.Attribute("Project") == projectId && (int)d.Attribute("Id") == documentId);
    }

    static XElement Project(int projectId)
    {
        return _datasource.Root.Elements("Project").FirstOrDefault(p => (int)p.Attribute("Id") == projectId);
    }

    static string Stored(XElement document)
    {
        return Path.Combine(_folder, (string)document.Attribute("File"));
    }

    // A folder of the datasource, written with "\" as ProjectWise writes paths.
    static string Folder(string name)
    {
        return Path.GetFullPath(Path.Combine(_folder, name)).Replace('/', '\\').TrimEnd('\\') + "\\";
    }

    static void Save()
    {
        _datasource.Save(Path.Combine(_folder, "datasource.xml"));
    }

    static bool Fail(string message)
    {
        _lastError = message;
        return false;
    }
}
