/*
 * Manages resource lists: XML files kept as documents in a document store, where each Document
 * element names another stored document to copy to the workstation. WriteDocumentDetailsToXML
 * appends Document entries with the same attributes that CopyOutFilesFromXML and PurgeFilesFromXML
 * later read. DisplayAndEditResourceList checks out a list and opens an editor on it. The process
 * environment variable chResourceList carries the checked-out list path from the editor launch to
 * WriteDocumentDetailsToXML. chReadInstructions carries the outcome of the instructions dialog
 * back to the two ShowProjectInstructions methods. Every store call goes through PWWrapper, which
 * the constructor initializes, and most public methods report problems in message boxes and return
 * false rather than throwing.
 */
using System;
using System.Windows.Forms;
using System.Xml;
using System.Text;
using System.Runtime.InteropServices;
using Microsoft.Win32;
using System.IO;
using System.Diagnostics;
using System.Collections.Generic;
using System.Threading;


namespace PWResourceList 
{
    /// <summary>
    /// ClassInterfaceType.None means COM clients get no generated class interface, so they reach
    /// these methods only through IPWResourceList.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None)]
    public class PWResourceList: IPWResourceList

    {
        #region Data Members and Constructor/Destructor
  
        /// <summary>
        /// Base key under HKEY_CURRENT_USER that SetHCUReg creates and writes below. The sKey
        /// argument becomes a subkey of it, so SetHCUReg("acad", ...) writes under this path plus
        /// \acad.
        /// </summary>
        public readonly string REGISTRY_KEY = @"SOFTWARE\EVROVEX HILL\ProjectWise";
        /// <summary>
        /// Key under HKEY_LOCAL_MACHINE whose Enabled value CopyOutFilesFromXML and
        /// PurgeFilesFromXML read. Only the text FALSE, in any case, turns both into no-ops that
        /// return true. A missing key or value leaves them enabled, because GetHLMReg then returns
        /// an empty string.
        /// </summary>
        public readonly string RESOURCELIST_ENABLE = @"SOFTWARE\EVROVEX HILL\ProjectWise\ResourceList";

        /// <summary>
        /// Every instance initializes the PWWrapper API layer and its ODS layer before any other
        /// method runs, and the methods below assume both calls succeeded. Their return values are
        /// not checked.
        /// </summary>
        public PWResourceList()
		{
            PWWrapper.aaApi_Initialize(0);
            PWWrapper.ODSInitialize();
		}

        #endregion

        /// <summary>
        /// Escapes the four XML-special characters and strips several others, with the two
        /// variables taking turns as the source and target of each step. The &amp; is replaced
        /// first so that the ampersands introduced by &amp;gt;, &amp;lt; and &amp;quot; are not
        /// escaped a second time. Example: "a&lt;b#1" becomes "a&amp;lt;b1". A null argument throws
        /// at the Clone call.
        /// </summary>
        private string CleanUpString(string sInString)
        {
            string sInputString = (string) sInString.Clone();
            string sReturnValue = "";

            sReturnValue = sInputString.Replace("&", "&amp;");
            sInputString = sReturnValue.Replace(">", "&gt;");
            sReturnValue = sInputString.Replace("<", "&lt;");
            sInputString = sReturnValue.Replace("\"", "&quot;");
            sReturnValue = sInputString.Replace("#", "");
            sInputString = sReturnValue.Replace("$", "");
            sReturnValue = sInputString.Replace("%", "");
            sInputString = sReturnValue.Replace("@", "");
            sReturnValue = sInputString.Replace("\t", "");
            sInputString = sReturnValue.Replace("\n", "");
           
            return sInputString;

        }

        /// <summary>
        /// Returns the last count characters of s, or all of s when count is at least its length.
        /// It returns an empty string when s is null or count is zero or negative. Example:
        /// Right("plan.SDR", 4) gives ".SDR", and Right("ab", 4) gives "ab".
        /// </summary>
        static string Right(string s, int count)
        {
            string value = string.Empty;
            if (s != null && count > 0)
            {
                int length = s.Length - count;
                // A length of exactly zero means count equals the string length, which falls to
                // the else branch and returns s unchanged, the same result Substring would give.
                if (length > 0)
                {
                    value = s.Substring(length, count);
                }
                else
                {
                    value = s;
                }
            }
            return value;
        }

        #region XML Editing and Reading Functions

        /// <summary>
        /// Looks under each node of attrNodes for children matching the XPath sType. It returns the
        /// inner text of the first child whose Name attribute equals sName exactly, so the match is
        /// case-sensitive. CopyOutFilesFromXML and PurgeFilesFromXML use it to read the FileName
        /// GeneralAttribute of a Document entry. An empty list or no match gives an empty string.
        /// </summary>
        private string GetXMLValue(System.Xml.XmlNodeList attrNodes, string sType, string sName)
        {

            if (attrNodes.Count > 0)
            {
                foreach (XmlNode attrNode in attrNodes)
                {
                    if (attrNode.HasChildNodes)
                    {
                        System.Xml.XmlNodeList childNodes = attrNode.SelectNodes(sType);
                        foreach (XmlNode childNode in childNodes)
                        {
                            if (childNode.Attributes["Name"].Value == sName)
                            {
                                return childNode.InnerText;
                            }

                        }
                    }

                }
            }
            return ("");
        }
        #endregion

        #region Registry Functions

        /// <summary>
        /// Reads value sSubKey from HKEY_LOCAL_MACHINE\sKey as text. A missing key or value gives
        /// an empty string. An exception is shown in a message box and also yields an empty string,
        /// so callers treat a read failure the same as absence.
        /// </summary>
        private string GetHLMReg(string sKey, string sSubKey)
        {
            try
            {
                RegistryKey localKey = Registry.LocalMachine;
                // The using block disposes the opened key on every return path, including the
                // early returns inside it.
                using (RegistryKey subKey = localKey.OpenSubKey(sKey))
                {
                    if (subKey != null)
                    {
                        if (subKey.GetValue(sSubKey) != null)
                        {
                            return (subKey.GetValue(sSubKey).ToString());
                        }
                        else
                            return("");
                    }
                    else
                        return ("");
                }

            }
            catch (Exception e)
            {
                MessageBox.Show(e.Message, "Error Getting Reg Value", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }

            return ("");

        }

        /// <summary>
        /// Writes sSubKeyValue as value sSubKey under HKEY_CURRENT_USER\REGISTRY_KEY\sKey, creating
        /// both keys if they do not exist. Returns true on success; on any exception it shows the
        /// message and returns false. CopyOutFilesFromXML uses it to clear and later set the
        /// CommandLine value under the acad subkey.
        /// </summary>
        private bool SetHCUReg(string sKey, string sSubKey, string sSubKeyValue)
        {
            try 
			{
                RegistryKey localKey = Registry.CurrentUser.CreateSubKey(REGISTRY_KEY);
                RegistryKey subKey = localKey.CreateSubKey(sKey);

                subKey.SetValue(sSubKey, sSubKeyValue);

                subKey.Close();
                localKey.Close();

                return true;
			} 
			catch (System.Exception excep) 
			{
                MessageBox.Show(excep.Message, "something wrong with setting Reg", MessageBoxButtons.YesNo, MessageBoxIcon.Question);
			}

			return false;

        }

        #endregion

        #region Project Wise functions

        #region General Functions

        /// <summary>
        /// Creates an element named sNodeName in the parent's owning document and adds one
        /// attribute only when sAttributeName is non-empty. It sets the element's text to sValue
        /// and appends it to parentElement. Any exception, for example from an invalid element
        /// name, is swallowed, so the child is simply missing. WriteDocumentDetailsToXML builds its
        /// General block of GeneralAttribute entries with this method.
        /// </summary>
        private void AddSubNode(ref XmlElement parentElement, string sNodeName, string sAttributeName, string sAttributeValue, string sValue)
        {
            try
            {
                XmlElement xmlNode = parentElement.OwnerDocument.CreateElement(sNodeName);
                if ((sAttributeName != null) && (sAttributeName.Length > 0))
                    xmlNode.SetAttribute(sAttributeName, sAttributeValue);

                // The InnerText setter escapes markup characters itself, so document properties
                // containing < or & are stored as text rather than parsed as XML.
                xmlNode.InnerText = sValue;

                parentElement.AppendChild(xmlNode);
            }
            catch (Exception)
            {
            };
        }

        /// <summary>
        /// Copies CustomAttribute values into the database columns linked to one document. For each
        /// link of the document it selects the link-data record and checks every attribute node
        /// that has a Name and non-empty text. It matches those names case-insensitively against
        /// the record's columns and stages each new value. UpdateLinkData is called only when at
        /// least one value was staged. Returns true whenever attrNodes is non-empty, even when no
        /// environment table was found, and false only for an empty list.
        /// </summary>
        private bool UpdateAttributesFromNodeList(System.Xml.XmlNodeList attrNodes, int iProjectNo, int iDocumentNo)
        {
            if (attrNodes.Count > 0)
            {
                int iDesignIndex = 0;
                int iEnvTableId = 0;
                int iColumnCount = 0;
                // The project's environment lookup fills iEnvTableId and iColumnCount. Without an
                // environment table the link loop is skipped and nothing is written.
                if(PWWrapper.aaApi_GetEnvTableInfoByProject(iProjectNo, ref iDesignIndex, ref iEnvTableId, ref iColumnCount))
                {

                    int iLinkCount = PWWrapper.aaApi_SelectLinks(iProjectNo, iDocumentNo);

                    for (int x=0; x < iLinkCount; x++)
                    {

                        // Read for link index x before the link data is selected, then passed to
                        // UpdateLinkData below to say which record to write.
                        string sLinkPath = PWWrapper.aaApi_GetLinkStringProperty(PWWrapper.LinkProperty.ColumnValue, x);

                        int iLinkDataCount = 0;

                        // The selection writes the number of columns into iLinkDataCount, which
                        // bounds the column loop below; the call's return value is not used.
                        PWWrapper.aaApi_SelectLinkDataByObject(iEnvTableId, PWWrapper.ObjectTypeForLinkData.Document, iProjectNo,
                                                                iDocumentNo, null, ref iLinkDataCount, null, PWWrapper.LinkDataSelectFlags.Record);
                        PWWrapper.aaApi_FreeLinkDataUpdateDesc();
                        

                        // Becomes true only when an UpdateLinkDataColumnValue call succeeds, so a
                        // link whose attributes match no column is not written back.
                        bool bUpdateRequired = false;
                        foreach (XmlNode attrNode in attrNodes)
                        {
                            if ((attrNode.Attributes["Name"] != null) && (attrNode.InnerText != null))
                                if (attrNode.InnerText.Length > 0)
                                {
                                    for (int y=0; y < iLinkDataCount; y++)
                                    {
                                        string sColumnName = PWWrapper.aaApi_GetLinkDataColumnStringProperty(PWWrapper.LinkDataProperty.ColumnName, y);

                                        // Column names match attribute names without regard to
                                        // case. When several attribute nodes match the same
                                        // column, each one is staged in turn, in list order.
                                        if (sColumnName.ToLower() == attrNode.Attributes["Name"].Value.ToLower())
                                        {
                                            int iColumnId = PWWrapper.aaApi_GetLinkDataColumnNumericProperty(PWWrapper.LinkDataProperty.ColumnID, y);
                                            // The column whose id equals iColumnCount from the
                                            // environment lookup is never updated, even when its
                                            // name matches.
                                            if (iColumnId != iColumnCount)
                                            {
                                                if(PWWrapper.aaApi_UpdateLinkDataColumnValue(iEnvTableId,iColumnId,attrNode.InnerText))
                                                    bUpdateRequired = true;
                                            }
                                        }
                                    }

                                }
                        }
                        if(bUpdateRequired)
                            PWWrapper.aaApi_UpdateLinkData(iEnvTableId, iColumnCount, sLinkPath);
                    }
                }
                
                return true;
            }


            return false;
        }

        #endregion

        #region CloudPlanner Related Functions

        /// <summary>
        /// Opens the resource-list editor on one document, using chResourceList as a guard so that
        /// only one editor runs at a time. If the variable already has a value, the call refuses.
        /// Otherwise the document is checked out and parsed once as XML to reject files that are
        /// not lists. The checked-out path is then stored in chResourceList for
        /// WriteDocumentDetailsToXML to find, and the editor form is shown without blocking.
        /// </summary>
        public bool DisplayAndEditResourceList(int iProjectNo, 
                                                    int iDocumentNo,
                                                    string sXMLFile, 
                                                    string sCopiedOutFile, 
                                                    string sDatasourceName)
        {
            try
            {
                int bufferLength = 1024;
                StringBuilder envBuilder = new StringBuilder(bufferLength);
                uint bufferSize;
                // A nonzero result means chResourceList currently has a value in this process
                // environment, which is taken to mean an editor is already open.
                bufferSize = PWWrapper.GetEnvironmentVariable("chResourceList", envBuilder, (uint)bufferLength);
                if (bufferSize > 0)
                {
                    MessageBox.Show("The ResourecList Editor is already open. Please close first.", 
                        "ResouceList Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return false;
                }
                
                // One 1024-character buffer receives the local path of the checked-out file, and
                // its Capacity is passed so the call knows the buffer size.
                StringBuilder szCopiedOutFile = new StringBuilder(1024);

                if (PWWrapper.aaApi_CheckOutDocument(iProjectNo, iDocumentNo, null, szCopiedOutFile, szCopiedOutFile.Capacity))
                {
                    XmlDocument xmlDoc;
                    try
                    {
                        // The loaded document serves only as a format check; the editor form is
                        // given the path, not this XmlDocument.
                        xmlDoc = new XmlDocument();
                        xmlDoc.Load(szCopiedOutFile.ToString());
                    }
                    catch
                    {
                        MessageBox.Show("The file does not appear to be a ResourceList type file.",
                                        "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);

                        // On a parse failure the checkout is freed for the current user. The
                        // second message appears only when freeing fails, and false is returned
                        // either way.
                        if (PWWrapper.aaApi_FreeDocument(iProjectNo, iDocumentNo, PWWrapper.aaApi_GetCurrentUserId()))
                            return false;

                        MessageBox.Show("Failed to Free checked out file.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);

                        return false;
                    }
                }
                else
                {
                    MessageBox.Show(PWWrapper.aaApi_GetLastErrorMessage(),"Failed to checkout File", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return false;
                }

                // Set only after a successful checkout and parse, so a failed attempt leaves the
                // guard clear for the next try.
                PWWrapper.SetEnvironmentVar("chResourceList", szCopiedOutFile.ToString());

                PWResourceEditor frmEditor = new PWResourceEditor(szCopiedOutFile.ToString(), iProjectNo, iDocumentNo );
                // Show returns at once, so this method returns true while the editor is still
                // open.
                frmEditor.Show();

                return true;

            }
			catch (System.Exception excep) 
			{
                MessageBox.Show(excep.Message, "checkout file", MessageBoxButtons.YesNo, MessageBoxIcon.Question);
			}

			return false;

        }
       
        /// <summary>
        /// Loads sXMLFile and passes the CustomAttribute elements of each Custom child of the root
        /// to UpdateAttributesFromNodeList, skipping Custom elements that have no children. The
        /// per-group results are ignored. Any exception, such as an unreadable file or a missing
        /// root, is swallowed and false is returned without a message.
        /// </summary>
        public bool ReadAttributesFromXML(string sXMLFile, int iProjectNo, int iDocumentNo)
        {
            try
            {

                XmlDocument xmlDoc = new XmlDocument();
                xmlDoc.Load(sXMLFile);

                // SelectNodes with a bare name matches only direct children of the root, so Custom
                // elements nested deeper are not read.
                System.Xml.XmlNodeList customNodes = xmlDoc.DocumentElement.SelectNodes("Custom");

                foreach (XmlNode customNode in customNodes)
                {
                    if (customNode.HasChildNodes)
                    {
                        System.Xml.XmlNodeList attrNodes = customNode.SelectNodes("CustomAttribute");

                        UpdateAttributesFromNodeList(attrNodes, iProjectNo, iDocumentNo);

                    }
                }

                return true;
            }
            catch (Exception)
            {
            };


            return false;

        }

        #endregion


        #region RichProject Related Functions

        /// <summary>
        /// Walks up the folder tree from iProjectNo to the rich project that contains it, showing
        /// each ProjectInstructions document found on the way. The walk runs only when exactly one
        /// rich project is returned for the folder. At each level the first matching document is
        /// copied out and shown modally. It is purged again if chReadInstructions reads back as
        /// false. Returns true on every normal exit, including when no rich project exists.
        /// </summary>
        public bool ShowMyProjectInstructions(int iProjectNo, int iDocumentNo, string sXMLFile, string sCopiedOutFile, string sDatasourceName)
        {
            try
            {
                bool boolDocFound = false;
                IntPtr bufferRichProject = PWWrapper.aaApi_SelectRichProjectOfFolder(iProjectNo);
                if (bufferRichProject != IntPtr.Zero)
                {
                    if (PWWrapper.aaApi_DmsDataBufferGetCount(bufferRichProject) == 1)
                    {
                        // Identifies the rich project's own folder, and reaching it ends the walk.
                        // Example: a folder 40 inside folder 30 inside rich project 20 is searched
                        // at 40, then 30, then 20, and the walk stops after 20.
                        int iRichProjectNo = PWWrapper.aaApi_DmsDataBufferGetNumericProperty(bufferRichProject, 1, 0);
                        int iCurrentProject = iProjectNo;
                        int iParentProject = 0;
                        while (iCurrentProject != 0)
                        {
                            // Searches only the current level for documents named
                            // ProjectInstructions. When several match, only index 0 of the
                            // selection is used.
                            int iCount = PWWrapper.aaApi_SelectDocumentsByNameProp(iCurrentProject, null, "ProjectInstructions", null, null);
                            if (iCount > 0)
                            {
                                boolDocFound = true;
                                int iInstructionsDocNo = PWWrapper.aaApi_GetDocumentId(0);
                                // Records the copy state before the copy-out and writes it to
                                // chReadInstructions ahead of the dialog. If the dialog leaves the
                                // variable unchanged, this value is what is read back, so a copy
                                // that was already current ("true") is not purged.
                                string sIsCopySynced = "false";
                                if (PWWrapper.aaApi_IsDocumentCopyUpToDate(iCurrentProject, iInstructionsDocNo))
                                    sIsCopySynced = "true";

                                StringBuilder strPath = new StringBuilder(1024);
                                bool bCopied = PWWrapper.aaApi_CopyOutDocument(iCurrentProject, iInstructionsDocNo, null, strPath, strPath.Capacity);
                                
                                // Set sTest with Environment Variable for VBA/Macro check to exsits
                                int bufferLength = 6;
                                StringBuilder sTest = new StringBuilder(bufferLength);
                                PWWrapper.SetEnvironmentVar("chReadInstructions", sIsCopySynced);

                                if (bCopied)
                                {
                                    frmBrowser frmBrowser = new frmBrowser(strPath.ToString());
                                    frmBrowser.ShowDialog();
                                }
                                // The six-character buffer holds "false" plus a terminator. Only a
                                // read-back value equal to false, ignoring case, leads to the
                                // purge below.
                                PWWrapper.GetEnvironmentVariable("chReadInstructions", sTest, (uint)bufferLength);

                                if (sTest.ToString().ToLower() == "false")
                                {
                                    // Purging the local copy means the up-to-date check fails on
                                    // the next call, so the instructions are shown again, as the
                                    // message tells the user. The message appears only when the
                                    // purge succeeds.
                                    if (PWWrapper.aaApi_PurgeDocumentCopy(iCurrentProject, iInstructionsDocNo, PWWrapper.aaApi_GetCurrentUserId()))
                                        MessageBox.Show("Project Instructions will continue to be displayed until you confirm you have read and agreed to them.", "ProjectInstructions status", MessageBoxButtons.OK, MessageBoxIcon.Information);

                                }
                            }
                            // The rich project's own level has now been searched, so the walk ends
                            // here. The no-instructions message appears only when no document was
                            // found at any level visited.
                            if (iCurrentProject == iRichProjectNo)
                            {
                                PWWrapper.aaApi_DmsDataBufferFree(bufferRichProject);
                                if (boolDocFound == false)
                                    MessageBox.Show("There are no Project Instructions for this Project. ", "Project Instructions", MessageBoxButtons.OK, MessageBoxIcon.Information);

                                return true;
                            }

                            // Reads the current folder's data to find its parent, which becomes
                            // the next level searched. A parent of zero ends the walk below
                            // without reaching the rich project.
                            IntPtr bufferParentProject = PWWrapper.aaApi_SelectProjectDataBuffer(iCurrentProject);
                            if (bufferParentProject != IntPtr.Zero)
                            {
                                if (PWWrapper.aaApi_DmsDataBufferGetCount(bufferParentProject) == 1)
                                {
                                    iParentProject = PWWrapper.aaApi_DmsDataBufferGetNumericProperty(bufferParentProject, 22, 0);
                                }
                            }
                            PWWrapper.aaApi_DmsDataBufferFree(bufferParentProject);
                            if (iParentProject == 0)
                            {
                                PWWrapper.aaApi_DmsDataBufferFree(bufferRichProject);
                                return true;
                            }
                            iCurrentProject = iParentProject;
                        }
                    }
                }
                PWWrapper.aaApi_DmsDataBufferFree(bufferRichProject);
                return true;
            }
            catch (Exception excep)
            {
                MessageBox.Show(excep.Message, "error", MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
            return false;

        }


        /// <summary>
        /// Shows the instructions document itself unless the process runs in distribution mode or
        /// the local copy is already current. Before the dialog, chReadInstructions is emptied, so
        /// only a dialog that writes false causes the purge that keeps the instructions showing
        /// next time. Unlike ShowMyProjectInstructions, it does not search parent folders. It
        /// returns true unless an exception occurs.
        /// </summary>
        public bool ShowProjectInstructions(int iProjectNo, int iDocumentNo, string sXMLFile, string sCopiedOutFile, string sDatasourceName)
        {
            try
            {
                //are we in distribution mode and showing the instructions already?
                //if so skip showing the instructions again
                int bufferLength = 10;
                StringBuilder sTest = new StringBuilder(bufferLength);
                uint bufferSize;

                // Any value in EVROVEX_DISTSERVER, whatever its content, makes the call return a
                // nonzero size and skips the display entirely.
                bufferSize = PWWrapper.GetEnvironmentVariable("EVROVEX_DISTSERVER", sTest, (uint)bufferLength);
                if (bufferSize > 0)
                {
                    return true;
                }

                //the instruction haven't been shown yet, lets do it
                //the logic here is different because the document may not be checked in before this hook event
                if (PWWrapper.aaApi_IsDocumentCopyUpToDate(iProjectNo, iDocumentNo) == false)
                {
                    // A local copy that is already current is taken as already shown, and the
                    // method returns true without a dialog. Otherwise the document is copied out
                    // and displayed.
                    StringBuilder strPath = new StringBuilder(1024);
                    bool bCopied = PWWrapper.aaApi_CopyOutDocument(iProjectNo, iDocumentNo, null, strPath, strPath.Capacity);

                    // Set sTest with Environment Variable for VBA/Macro check to exsits
                    bufferLength = 6;
                    StringBuilder sTest2 = new StringBuilder(bufferLength);
                    // The variable is emptied rather than seeded with the copy state, so a dialog
                    // that writes nothing leaves it empty and no purge happens.
                    PWWrapper.SetEnvironmentVar("chReadInstructions", "");

                    if (bCopied)
                    {
                        frmBrowser frmBrowser = new frmBrowser(strPath.ToString());
                        frmBrowser.ShowDialog();
                    }
                    PWWrapper.GetEnvironmentVariable("chReadInstructions", sTest2, (uint)bufferLength);

                    // Only a value equal to false, ignoring case, triggers the purge. An empty or
                    // any other value keeps the fresh copy.
                    if (sTest2.ToString().ToLower() == "false")
                    {
                        if (PWWrapper.aaApi_PurgeDocumentCopy(iProjectNo, iDocumentNo, PWWrapper.aaApi_GetCurrentUserId()))
                            MessageBox.Show("Project Instructions will continue to be displayed until you confirm you have read and agreed to them.", "ProjectInstructions status", MessageBoxButtons.OK, MessageBoxIcon.Information);

                    }
                }
                return true;
            }
            catch (Exception excep)
            {
                MessageBox.Show(excep.Message, "error", MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
            return false;

        }

        /// <summary>
        /// Copies every document named in a resource list to the workstation and prepares settings
        /// that other programs read. After the Enabled check it gives out the list and sets
        /// EVROVEX_PROJNUMBER and EVROVEX_PROJPATH from the rich project. It then processes
        /// Document entries in ascending Order, appending a Local element to each. Next it writes
        /// the CommandLine registry value and saves the list back. Finally it runs the registry
        /// console when a RegmanXML entry was copied, then the ResourceDelta comparison. The status
        /// form is closed on every exit path.
        /// </summary>
        public bool CopyOutFilesFromXML(int iProjectNo, int iDocumentNo, string sXMLFile, string sCopiedOutFile, string sDatasourceName)
        {
            string sSDR = "";
            string sPROJXLS = "";
            string szProjPath = null;
            string szLocalPath = null;
            string sFileName = "";
            // Set when any copied entry has Type RegmanXML, which later triggers the registry
            // console run.
            bool boolRegManFile = false;
            // Reset for each matched entry and read after each Order pass to decide whether to run
            // sProjXlsFile.
            bool executeTest = false;
            // Holds the path of the most recently copied file; the execute step runs whatever path
            // is here.
            string sProjXlsFile = "";
            frmStatus frmStatusBarCO = null;

            try
            {
                frmStatusBarCO = new frmStatus();
                frmStatusBarCO.Show();
                frmStatusBarCO.Refresh();

                // The CommandLine value is cleared before anything else, even before the Enabled
                // check, so a run that stops early leaves no arguments from an earlier run. It is
                // written again near the end.
                SetHCUReg("acad", "CommandLine", "");

                if (GetHLMReg(RESOURCELIST_ENABLE, "Enabled").ToUpper() == "FALSE")
                {
                    frmStatusBarCO.Close();
                    return true;
                }

                StringBuilder szProjPathSB = new StringBuilder(2048);
                // The folder path, joined with backslashes, feeds BuildCopyPath to decide where
                // the list itself is given out.
                if (PWWrapper.aaApi_GetProjectNamePath(iProjectNo, false, '\\', szProjPathSB, szProjPathSB.Capacity) == false)
                {
                    frmStatusBarCO.Close();
                    MessageBox.Show("ResourceList Error - " + PWWrapper.aaApi_GetLastErrorMessage(),
                                    "ResourceList Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return false;
                }

                string sPath = PWWrapper.BuildCopyPath(sDatasourceName, szProjPathSB.ToString());

                StringBuilder szCopiedOutFileSB = new StringBuilder(1024);

                // Both variables are emptied before the give-out, so a folder without a rich
                // project, number or path does not inherit values from an earlier run in this
                // process.
                PWWrapper.SetEnvironmentVar("EVROVEX_PROJPATH", "");
                PWWrapper.SetEnvironmentVar("EVROVEX_PROJNUMBER", "");

                // GiveOutDocument places a local copy of the list at sPath and returns its full
                // path in szCopiedOutFileSB. That file is loaded below and overwritten by the Save
                // near the end.
                if (PWWrapper.aaApi_GiveOutDocument(iProjectNo, iDocumentNo, sPath, szCopiedOutFileSB, szCopiedOutFileSB.Capacity) == false)
                {
                    frmStatusBarCO.Close();
                    MessageBox.Show("Error Getting Copy of ResourceList - " + PWWrapper.aaApi_GetLastErrorMessage(),
                      "ResourceList Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return false;
                }
  
                // An empty result, when no rich project or attribute exists, leaves
                // EVROVEX_PROJNUMBER empty. It also makes the .xls test below match any file name
                // ending in .xls.
                string sProjectNo = GetRichProjectProperty(iProjectNo, "PROJECT_Project_Number");

                string sProjectName = GetRichProjectProperty(iProjectNo, "PROJECT_Project_Name");
                StringBuilder szProjectPath = new StringBuilder(2048);

                // When exactly one rich project is found, its own folder path becomes the part of
                // EVROVEX_PROJPATH below the PROJ directory.
                IntPtr bufferRichProject = PWWrapper.aaApi_SelectRichProjectOfFolder(iProjectNo);
                if (bufferRichProject != IntPtr.Zero)
                {
                    if (PWWrapper.aaApi_DmsDataBufferGetCount(bufferRichProject) == 1)
                    {
                        int iRichProjectNo = PWWrapper.aaApi_DmsDataBufferGetNumericProperty(bufferRichProject, 1, 0);
                        PWWrapper.aaApi_GetProjectNamePath(iRichProjectNo, false, '\\', szProjectPath, szProjectPath.Capacity);

                    }
                    PWWrapper.aaApi_DmsDataBufferFree(bufferRichProject);
                }

                 // Five characters hold a drive value such as C: with room to spare. The result is
                 // used throughout as the drive prefix of local destination paths.
                 int bufferLength = 5;
                 StringBuilder szEVROVEXProj = new StringBuilder(bufferLength);

                 uint bufferSize;
                 bufferSize = PWWrapper.GetEnvironmentVariable("SystemDrive", szEVROVEXProj, (uint)bufferLength);

                 if (sProjectNo.Length > 0)
                     PWWrapper.SetEnvironmentVar("EVROVEX_PROJNUMBER", sProjectNo);
                 if (szProjectPath.Length > 0)
                 {
                     // Example: SystemDrive C: and rich project path Roads\Job1 give
                     // C:\PROJ\Roads\Job1\. Without a SystemDrive value the fixed prefix C:\PROJ\
                     // is used instead.
                     if (bufferSize > 0)
                         szProjPath = szEVROVEXProj.ToString()+"\\PROJ\\" + szProjectPath.ToString() + "\\";
                     else
                         szProjPath = "C:\\PROJ\\" + szProjectPath.ToString() + "\\";

                     PWWrapper.SetEnvironmentVar("EVROVEX_PROJPATH", szProjPath);
                 }

                XmlDocument xmlDoc = new XmlDocument();

                xmlDoc.Load(szCopiedOutFileSB.ToString());


                // GetElementsByTagName finds Document elements at any depth and returns a live
                // list. The loops below only append Local children, so the count does not change
                // while iterating.
                System.Xml.XmlNodeList docNodes = xmlDoc.GetElementsByTagName("Document");

                frmStatusBarCO.ProgressValue = 0;
                frmStatusBarCO.Refresh();
                frmStatusBarCO.ProgressMax = docNodes.Count;
                
                //we need to respect the order of the items so even though it is much
                // more djusted it is done this way.
                for (int iOrderNo=1; iOrderNo < docNodes.Count+1; iOrderNo++)
                {
                    // Each pass scans all entries for those whose Order equals iOrderNo, so the
                    // work is quadratic in the entry count. Example: three entries with Order 2,
                    // 1, 3 are handled in the order second element, first, third. An Order outside
                    // 1..Count is never processed, and equal Orders are handled together in
                    // document order. A missing or non-numeric Order throws FormatException, which
                    // ends the whole method through the outer catch.
                    for (int x = 0; x < docNodes.Count; x++)
                    {
                        string sOrder = ((XmlElement)docNodes[x]).GetAttribute("Order");
                        if (Convert.ToInt32(sOrder) == iOrderNo)
                        {
                            string sProjNo = ((XmlElement)docNodes[x]).GetAttribute("ProjectNumber");
                            string sDocNo = ((XmlElement)docNodes[x]).GetAttribute("DocumentNumber");
                            string sDataSource = ((XmlElement)docNodes[x]).GetAttribute("DatasourceName");
                            string sProjectPath = ((XmlElement)docNodes[x]).GetAttribute("ProjectPath");
                            string sRichProject = ((XmlElement)docNodes[x]).GetAttribute("RichProject");
                            //default the the mode to relative to the c:\
                            string sMode = ((XmlElement)docNodes[x]).GetAttribute("Mode");
                            sOrder = ((XmlElement)docNodes[x]).GetAttribute("Order");
                            string sType = ((XmlElement)docNodes[x]).GetAttribute("Type");
                            XmlNodeList attrNodes = ((XmlElement)docNodes[x]).SelectNodes("General");

                            // The FileName GeneralAttribute decides below whether a copy is
                            // attempted at all. It also labels the progress bar, for example
                            // "plan.dwg (2/5)".
                            sFileName = GetXMLValue(attrNodes, "GeneralAttribute", "FileName");
                            frmStatusBarCO.ProgressValue = iOrderNo - 1;
                            frmStatusBarCO.ProgressLabel = sFileName + " (" + iOrderNo.ToString() + "/" + docNodes.Count.ToString() + ")";
                            frmStatusBarCO.Refresh();
               
                            // bCheckOut starts true, so COPYOUT and EXECUTE entries are copied
                            // unless the firsttime test below clears it.
                            bool bCheckOut = true;

                            executeTest = false;
                            // szProjPath is reset for each entry. It stays null for EXECUTE and
                            // COPYOUT entries, and only other types receive a BuildCopyPath
                            // destination.
                            szProjPath = null;
                            szLocalPath = null;
                            //check to see if we are to go out for the execution of file
                            if ((sType.ToUpper() == "COPYOUT") || (sType.ToUpper() == "EXECUTE"))
                            {
                                //we need to do something different, only execute file if the filedate disatances
                                if (sType.ToLower() == "execute")
                                {
                                    // EXECUTE entries are always copied. Mode firsttime runs the
                                    // file only when the local copy was not already up to date,
                                    // everytime runs it after every copy, and any other Mode
                                    // leaves executeTest true.
                                    executeTest = true;
                                    if (sMode.ToLower() == "firsttime")
                                    {
                                        if (PWWrapper.aaApi_IsDocumentCopyUpToDate(Convert.ToInt32(sProjNo), Convert.ToInt32(sDocNo)))
                                        {
                                            executeTest = false;
                                            bCheckOut = true;
                                        }
                                        else
                                        {
                                            executeTest = true;
                                            bCheckOut = true;
                                        }
                                    }
                                    if (sMode.ToLower() == "everytime")
                                    {
                                        executeTest = true;
                                        bCheckOut = true;
                                    
                                    }
                                }
                                else
                                {
                                    //the mode indicated that we are to only do this once.
                                    if ((sMode.ToLower() == "firsttime") && (PWWrapper.aaApi_IsDocumentCopyUpToDate(Convert.ToInt32(sProjNo), Convert.ToInt32(sDocNo))))
                                    {
                                        // COPYOUT with Mode firsttime skips the copy when the
                                        // local copy is current. bCopied then stays true and the
                                        // entry still gets its Local element, with an empty
                                        // FileName because no path was returned.
                                        bCheckOut = false; //we already have it
                                    }

                                    //the mode indicated that we should default to the modified time of the actual file so we need to purge
                                    // so that we dont have a false "is copy synced"
                                    if ((sMode.ToLower() == "everytime") && (PWWrapper.aaApi_PurgeDocumentCopy(Convert.ToInt32(sProjNo), Convert.ToInt32(sDocNo), PWWrapper.aaApi_GetCurrentUserId())))
                                    {
                                        bCheckOut = true;
                                    }
                                }
                            }
                            else
                            {
                                // if it is copy out setup the destination path
                                szProjPath = PWWrapper.BuildCopyPath(sDataSource, sProjectPath);
                            }
                            // A fresh buffer for each entry. When no copy is made it stays empty,
                            // and that empty value flows into FileName and sProjXlsFile below.
                            StringBuilder szCopiedOutFileSB2 = new StringBuilder(1024);
                            bool bCopied = true;

                            //there is no point copying out the resource if we aren't going to use it
                            //the above hooks handle the execution of the file so do it when we are
                            //supposed to.
                            if (sFileName.Length > 0)
                            {
                                if (bCheckOut)
                                {
                                    // For COPYOUT and EXECUTE entries the destination argument is
                                    // null here; other types pass their BuildCopyPath destination.
                                    bCopied = PWWrapper.aaApi_CopyOutDocument(Convert.ToInt32(sProjNo), Convert.ToInt32(sDocNo), szProjPath, szCopiedOutFileSB2, szCopiedOutFileSB2.Capacity);
                                }
                                //shovel for quick access to get the file names out, if the copyout
                                //options isnt set than the file name will be left at whatever was 
                                //returned by the option. 
                                sProjXlsFile = szCopiedOutFileSB2.ToString();
                            }

                            // An empty FileName skips the copy but keeps bCopied true, so such
                            // entries still get a Local element and no error prompt.
                            if (bCopied)
                            {
                                // The ResourceListType attribute on the referenced document
                                // overrides the Mode attribute from the list, and Relative is the
                                // default when both are empty. This replaces sMode only after the
                                // Type and Mode decisions above have already been made.
                                string sResourceTypeValue = GetDocumentAttribute(Convert.ToInt32(sProjNo), Convert.ToInt32(sDocNo), "ResourceListType");
                                if (sResourceTypeValue.Length > 0)
                                {
                                    sMode = sResourceTypeValue;
                                }

                                if (sMode == "")
                                {
                                    sMode = "Relative";
                                }

                                // The Local child records where the file was placed. Example with
                                // drive C: and ProjectPath Roads/Job1: Absolute gives the
                                // destination C:\. RichProject true gives C:\PROJ\Roads\Job1\ with
                                // the Mode suffixed ;proj. Any other case gives C:\Roads\Job1\.
                                XmlElement xmlNode = xmlDoc.CreateElement("Local");
                                if (sMode == "Absolute")
                                {
                                    xmlNode.SetAttribute("Mode", sMode);
                                    xmlNode.SetAttribute("FileDestinationLocation", szEVROVEXProj.ToString() + "\\");
                                }
                                else 
                                {
                                    if(sRichProject == "true")
                                    {
                                        xmlNode.SetAttribute("Mode", sMode + ";proj");
                                        xmlNode.SetAttribute("FileDestinationLocation", szEVROVEXProj.ToString() + "\\PROJ\\" + sProjectPath.Replace("/", "\\") + "\\");
                                    }
                                    else
                                    {
                                        xmlNode.SetAttribute("Mode", sMode);
                                        xmlNode.SetAttribute("FileDestinationLocation", szEVROVEXProj.ToString() + "\\" + sProjectPath.Replace("/", "\\") + "\\");
                                    }
                                }
                                xmlNode.SetAttribute("FileSourceLocation", szProjPath);
                                xmlNode.SetAttribute("FileName", Path.GetFileName(szCopiedOutFileSB2.ToString()));
                                xmlNode.SetAttribute("Order", sOrder);
                                xmlNode.SetAttribute("Type", sType);
                                // Appended to the in-memory list, which is saved over the
                                // given-out file after all entries, so later readers of that file
                                // see these Local records.
                                docNodes[x].AppendChild(xmlNode);

                                // Compared in upper case, so the RegmanXML type written by
                                // WriteDocumentDetailsToXML matches.
                                if (sType.ToUpper() == "REGMANXML")
                                {
                                    boolRegManFile = true;
                                }

                                // Mirrors the Local destination, without the Absolute case, and is
                                // used only to build the /SDR argument.
                                if (sRichProject == "true")
                                {
                                    szLocalPath = szEVROVEXProj.ToString() + "\\PROJ\\" + sProjectPath.Replace("/", "\\") + "\\";
                                }
                                else
                                {
                                    szLocalPath = szEVROVEXProj.ToString() + "\\" + sProjectPath.Replace("/", "\\") + "\\";
                                }

                                // because there are some problems with enviro variables in LandXML addon we need to set these exclusively for that resource	
                                if (Right(sFileName.Trim(), 4).ToLower() == ".sdr")
                                {
                                    // Example: ProjectPath Roads/Job1, drive C: and file
                                    // survey.sdr give /SDR="C:\Roads\Job1\survey.sdr", with PROJ
                                    // inserted for rich projects. A later .sdr entry replaces an
                                    // earlier one.
                                    sSDR = @"/SDR=""" + szLocalPath + sFileName.Trim() + @"""";
                                }
                                // Matches a file name ending in the project number plus .xls,
                                // ignoring case. Project 12345 matches Job12345.XLS through its
                                // last nine characters. The path part comes from szProjPath, which
                                // is set only for types other than COPYOUT and EXECUTE.
                                if (Right(sFileName.Trim(), sProjectNo.Length + 4).ToLower() == sProjectNo.ToLower() + ".xls")
                                {
                                    sPROJXLS = @"/PROJXLS=""" + szProjPath + sFileName.Trim() + @"""";
                                }
                                
                            }
                            else
                            {
                                // Answering Yes skips this entry and continues. No closes the
                                // status form and returns false without saving the list.
                                if (MessageBox.Show("Failed to Copy Out Resource File " + sFileName
                                                    + ".  If you continue the application may not function properly.  Do you want to continue?",
                                                    "Resource Copy Error", MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.No)
                                {
                                    frmStatusBarCO.Close();
                                    return false;
                                }
                            }
                        }
                    }
                
                    //this is the section that propertly handles the execution of any file in the xml in the correct order
                    if (executeTest)
                    {
                        // Runs after each Order pass, using the executeTest and sProjXlsFile left
                        // by the entry matched in that pass, so execution follows Order. A missing
                        // file prompts the user; Yes still attempts the start, and any failure is
                        // shown before the loop continues.
                        bool boolFileExists = false;

                        string sExecute = sProjXlsFile;

                        if (boolFileExists == false)
                        {
                            FileInfo info = new FileInfo(sExecute);
                            if (info.Exists)
                            {
                                boolFileExists = true;
                            }

                            if (boolFileExists == false)
                            {
                                FileInfo normalInfo = new FileInfo(sExecute);
                                if ((normalInfo.Exists == false) && (MessageBox.Show("Failed to locate requested Executable.  If you continue the application may not function properly."
                                                                                    + "  Do you want to continue?", "Resource Copy Error", MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.No))
                                {
                                    frmStatusBarCO.Close();
                                    return false;
                                }
                                
                                boolFileExists = true;
                            }
                        }

                        //There is a rare instance where the file wasn't copyout and we are unable to execute this function.
                        if (boolFileExists)
                        {
                            frmStatusBarCO.ProgressStatus = "Executing...";
                            frmStatusBarCO.Refresh();
                            try
                            {
                                Process ExecuteProcess = new Process();
                                ExecuteProcess.StartInfo.FileName = Path.GetFullPath(sExecute);

                                // UseShellExecute must be false for output redirection. Any path
                                // containing .bat runs in a visible window with nothing
                                // redirected; other programs run hidden with their output
                                // captured.
                                ExecuteProcess.StartInfo.UseShellExecute = false;
                                ExecuteProcess.StartInfo.RedirectStandardOutput = true;
                                if (sExecute.Contains(".bat"))
                                {
                                    ExecuteProcess.StartInfo.CreateNoWindow = false;
                                    ExecuteProcess.StartInfo.RedirectStandardError = false;
                                    ExecuteProcess.StartInfo.RedirectStandardInput = false;
                                    ExecuteProcess.StartInfo.RedirectStandardOutput = false;

                                }
                                else
                                    ExecuteProcess.StartInfo.CreateNoWindow = true;

                                ExecuteProcess.Start();
                                // Output is read to the end before waiting, so a child that fills
                                // the pipe cannot block. The loop then checks once a second until
                                // the process exits, holding up the calling thread meanwhile.
                                if (ExecuteProcess.StartInfo.RedirectStandardOutput)
                                    ExecuteProcess.StandardOutput.ReadToEnd();
                                while (!ExecuteProcess.HasExited)
                                {
                                    Thread.Sleep(1000);
                                }

                            }
                            catch (Exception excep)
                            {
                                MessageBox.Show(excep.Message, "Info", MessageBoxButtons.OK, MessageBoxIcon.Information);
                            }

                        }
                        
                    }
                }

                // Sets the CommandLine value under the acad subkey from what was found. An .sdr
                // file and a matching .xls file give both arguments plus /projnum, and an .sdr
                // alone gives /SDR plus /projnum. Otherwise the value is empty, even when an .xls
                // matched. Example: /SDR="C:\Roads\Job1\survey.sdr" /projnum="12345".
                if (sSDR != "")
                {
                    if (sPROJXLS != "")
                        SetHCUReg("acad", "CommandLine", sSDR.Trim() + " " + sPROJXLS.Trim() + " /projnum=\""+ sProjectNo +"\"");
                    else
                        SetHCUReg("acad", "CommandLine", sSDR.Trim() + " /projnum=\"" + sProjectNo + "\"");
                }
                else
                    SetHCUReg("acad", "CommandLine", "");
               
                // Saves the list, with the added Local elements, over the given-out copy. Both the
                // registry console and ResourceDelta below read this saved file.
                xmlDoc.Save(szCopiedOutFileSB.ToString());

                if (boolRegManFile)
                {
                    bool boolFileExists = false;
                    // Search order for the console: the bin folder under the path from
                    // GetProjectWisePath, then Program Files (x86), then Program Files on the
                    // SystemDrive. If none exists and the user chooses to continue, the Program
                    // Files path is started anyway. The resulting exception then ends the method
                    // through the outer catch.
                    string sProgPath =  szEVROVEXProj.ToString() + @"\Program Files\EVROVEX HILL\RegMan\RegManConsole.exe";
                    string sProgPath2 = szEVROVEXProj.ToString() + @"\Program Files (x86)\EVROVEX HILL\RegMan\RegManConsole.exe";

                    
                    String sTempPath = PWWrapper.GetProjectWisePath();
                    if (sTempPath != null)
                    {
                        sTempPath = sTempPath + "bin\\RegManConsole.exe";
                        FileInfo ProjectWisePath = new FileInfo(sTempPath);
                        if (ProjectWisePath.Exists)
                        {
                            sProgPath = sTempPath;
                            boolFileExists = true;
                        }
                    }

                    if (boolFileExists == false)
                    {
                        FileInfo x86info = new FileInfo(sProgPath2);
                        if (x86info.Exists)
                        {
                            sProgPath = sProgPath2;
                            boolFileExists = true;
                        }


                        if (boolFileExists == false)
                        {
                            FileInfo normalInfo = new FileInfo(sProgPath);
                            if ((normalInfo.Exists == false) && (MessageBox.Show("Failed to locate Registry Setting Application (RegmanConsole.exe).  If you continue the application may not function properly."
                                                                                + "  Do you want to continue?", "Resource Copy Error", MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.No))
                            {
                                frmStatusBarCO.Close();
                                return false;
                            }
                           
                            boolFileExists = true;
                        }
                    }

                    if (boolFileExists)
                    {
                        frmStatusBarCO.ProgressStatus = "Setting Registry values.";
                        frmStatusBarCO.Refresh();
                        // The datasource name is split on colons, and its second part becomes
                        // DSNAME, so srv:db gives DSNAME=db. A name with no colon makes the index
                        // throw, which the outer catch reports.
                        var sDataSourceArray = sDatasourceName.Split(':');

                        // we need to do a little pre process here to check for the debug and testing
                        // environmental variables.  old school projectwise supported this, but apparently
                        // lost this functionality.

                        string sDebug = "False";
                        // The defaults are debug False and testing True. The two environment
                        // variables override them, with up to ten characters each.
                        string sTest = "True";
                        int testBufferLength = 10;
                        StringBuilder testSB = new StringBuilder(testBufferLength);
                        uint xBufferTest;

                        xBufferTest = PWWrapper.GetEnvironmentVariable("EVROVEX_Regmanconsole_debug", testSB, (uint)testBufferLength);
                        if (xBufferTest > 0)
                        {
                            sDebug = testSB.ToString();
                        }
                        StringBuilder testSB2 = new StringBuilder(testBufferLength);

                        xBufferTest = PWWrapper.GetEnvironmentVariable("EVROVEX_Regmanconsole_test", testSB2, (uint)testBufferLength);
                        if (xBufferTest > 0)
                        {
                            sTest = testSB2.ToString();
                        }

                        string sRegManConsoleParameters;
                        if (sProjectName != "")
                        {
                            // Arguments are joined without spaces, each key starting with a slash,
                            // for example
                            // /debug=False/testing=True/mode=PW/file=C:\w\list.xml/projno=12345/DSQUALNAME=srv:db/projname=Road/DSNAME=db/PWWORKDIR=C:\w.
                            // The projname part is left out when the project name is empty.
                            sRegManConsoleParameters = "/debug=" + sDebug
                                    + "/testing=" + sTest
                                    + "/mode=PW/file=" + szCopiedOutFileSB.ToString()
                                    + "/projno=" + sProjectNo + "/"
                                    + "DSQUALNAME=" + sDatasourceName + "/"
                                    + "projname=" + sProjectName + "/"
                                    + "DSNAME=" + sDataSourceArray[1] + "/"
                                    + "PWWORKDIR=" + PWWrapper.aaApi_GetWorkingDirectory().ToString();
                        }
                        else
                        {
                               sRegManConsoleParameters = "/debug=" + sDebug
                                            + "/testing=" + sTest
                                            + "/mode=PW/file=" + szCopiedOutFileSB.ToString()
                                            + "/projno=" + sProjectNo + "/"
                                            + "DSQUALNAME=" + sDatasourceName + "/"
                                            + "DSNAME=" + sDataSourceArray[1] + "/"
                                            + "PWWORKDIR=" + PWWrapper.aaApi_GetWorkingDirectory().ToString();
                        }

                        Process RegManProcess = new Process();

                        RegManProcess.StartInfo.FileName = Path.GetFullPath(sProgPath);
                        // Mono splits the arguments as a shell does, where "\" escapes the next character
                        RegManProcess.StartInfo.Arguments = Path.DirectorySeparatorChar == '/' ? sRegManConsoleParameters.Replace("\\", "\\\\") : sRegManConsoleParameters;

                        RegManProcess.StartInfo.UseShellExecute = false;
                        RegManProcess.StartInfo.RedirectStandardOutput = true;
                        RegManProcess.StartInfo.CreateNoWindow = true;

                        RegManProcess.Start();
                        // Output is drained before WaitForExit, so the console cannot block on a
                        // full pipe.
                        RegManProcess.StandardOutput.ReadToEnd();

                        // Wait to finish
                        RegManProcess.WaitForExit();
                    }
                }

                frmStatusBarCO.ProgressStatus = "Checking and expanding CAB files.";
                frmStatusBarCO.Refresh();

                // ResourceDelta is given the saved list, and Compare returns a message string that
                // is tested below. The status form is closed before any prompt appears.
                CrossoverLib.ResourceDelta rsrcDelta = new CrossoverLib.ResourceDelta(szCopiedOutFileSB.ToString(), "");
                CrossoverLib.ComparisonResults compResults = new CrossoverLib.ComparisonResults();
                List<string> cabfiles = null;
                string returnmessage = rsrcDelta.Compare(ref compResults, false, false, cabfiles);

                frmStatusBarCO.Refresh();
                frmStatusBarCO.Close();

                // Pass returns true silently. Any other text is shown, and answering No returns
                // false even though copies, settings and the saved list are already in place.
                if (returnmessage != "Pass")
                {
                    if (MessageBox.Show(returnmessage +
                        "  If you continue the application may not function properly.  Do you want to continue?",
                        "Resource Error", MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.No)
                    {
                        return false;
                    }
                    else
                    {
                        return true;
                    }
                }
                else
                {
                    return true;
                }
            }
            catch (Exception excep)
            {
                if (frmStatusBarCO != null) frmStatusBarCO.Close();
                MessageBox.Show(excep.Message, "error", MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
            return false;

        }

        public bool CopyOutGPKFile(int iProjectNo, int iDocumentNo, string sXMLFile, string sCopiedOutFile, string sDatasourceName)
        {
	
            try
            {
                return true;
            }
            catch (Exception excep)
            {
                MessageBox.Show(excep.Message, "error", MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
            return false;

        }

        /// <summary>
        /// Handles a document that stands for a set. SQL finds set documents (o_settype 2) named
        /// after the document's base name and keeps the first whose folder shares the same
        /// top-level folder. Each set member is copied next to that set's folder, and a
        /// resourcelistset XML listing them is written. The set document is then given out and
        /// ResourceDelta runs on the XML. It returns at the first matching row, and true when
        /// nothing matches.
        /// </summary>
        public bool CopyOutFilesFromSET(int iProjectNo, int iDocumentNo, string sXMLFile, string sCopiedOutFile, string sDatasourceName)
        {
            bool bCopyOut = false;
            string projectno = "";
            string szCopiedOutSetFileID = "";
            string szParentProjectSetFile = "";

            try
            {
                // The selection must return exactly one row, so that index 0 in the document
                // property calls below refers to this document.
                if (1 == PWWrapper.aaApi_SelectDocument(iProjectNo, iDocumentNo))
                {

                    StringBuilder szCurrentProjectPath = new StringBuilder(2048);
                    if (PWWrapper.aaApi_GetProjectNamePath(iProjectNo, false, '\\', szCurrentProjectPath, szCurrentProjectPath.Capacity) == false)
                    {
                        return false;
                    }

                    // Only the first path segment, the top-level folder, is compared with each
                    // candidate's path below.
                    String[] structfolder = szCurrentProjectPath.ToString().Split('\\');

                    string sDocumentName = PWWrapper.aaApi_GetDocumentStringProperty(PWWrapper.DocumentProperty.Name, 0);
                    // Example: a document named Roads.set gives the base name Roads. Quotes in the
                    // name are doubled for the SQL literal, so O'Neil becomes O''Neil.
                    string sbasename = Path.GetFileNameWithoutExtension(sDocumentName);

                    string sql = string.Format("SELECT o_projectno,o_itemno,o_setno FROM dms_doc where o_settype = 2  and o_itemname  = '{0}'", sbasename.Replace("'", "''"));
                    int iColumnCount = 0;
                    int iRows = PWWrapper.aaApi_SqlSelect(sql, IntPtr.Zero, ref iColumnCount);

                    for (int i = 0; i < iRows; i++)
                    {
                        projectno = PWWrapper.aaApi_SqlSelectGetData(i, 0);
                        szCopiedOutSetFileID = PWWrapper.aaApi_SqlSelectGetData(i, 1);
                        szParentProjectSetFile = PWWrapper.aaApi_SqlSelectGetData(i, 2);


                        StringBuilder szParentProjectPath = new StringBuilder(2048);
                        // A candidate whose folder path cannot be read is skipped.
                        if (PWWrapper.aaApi_GetProjectNamePath(Convert.ToInt32(projectno), false, '\\', szParentProjectPath, szParentProjectPath.Capacity) == false)
                        {
                            continue;
                        }
                        
                        string[] parentfolders = szParentProjectPath.ToString().Split('\\');
                        string szProjPath = "";

                        // Example: a current path Area1\Roads and a candidate path Area1\Sets
                        // match on Area1, while a candidate in Area2\Sets is skipped.
                        if (parentfolders[0] == structfolder[0])
                        {

                            IntPtr bufferSetData = PWWrapper.aaApi_SelectSetDataBuffer(Convert.ToInt32(szParentProjectSetFile));
                            if (bufferSetData != IntPtr.Zero)
                            {

                                XmlDocument xmlDocumentSingleSet = new XmlDocument();

                                //create the root node
                                XmlElement xmlRootNode = xmlDocumentSingleSet.CreateElement("", "ResourceListDocuments", "");

                                int bufferLength = 5;
                                StringBuilder szEVROVEXProj = new StringBuilder(bufferLength);
                                // SystemDrive supplies the drive prefix of each
                                // FileDestinationLocation written below.
                                PWWrapper.GetEnvironmentVariable("SystemDrive", szEVROVEXProj, (uint)bufferLength);

                                // The member count is read again on every iteration. Each member's
                                // project and document ids come from the set buffer, and selecting
                                // the member changes the current selection used to read its name.
                                for (int j = 0; j < PWWrapper.aaApi_DmsDataBufferGetCount(bufferSetData); j++)
                                {

                                    // retrieve the set document data
                                    int iProj = PWWrapper.aaApi_DmsDataBufferGetNumericProperty(bufferSetData, 6, j);
                                    int iDoc = PWWrapper.aaApi_DmsDataBufferGetNumericProperty(bufferSetData, 7, j);

                                    PWWrapper.aaApi_SelectDocument(iProj, iDoc);
                                    string sActualName = PWWrapper.aaApi_GetDocumentStringProperty(PWWrapper.DocumentProperty.Name, 0);

                                    // Every member is copied to the same destination, taken from
                                    // the set document's folder rather than the member's own
                                    // folder.
                                    szProjPath = PWWrapper.BuildCopyPath(sDatasourceName, szParentProjectPath.ToString());

                                    StringBuilder szCopiedOutFileSB = new StringBuilder(1024);

                                    bCopyOut = false; // Copy file only if needed
                                    // We should never return "*remote doucment* to copy" let's just check if not

                                    if (sActualName.Length > 0)
                                    {
                                        bCopyOut = PWWrapper.aaApi_CopyOutDocument(iProj, iDoc, szProjPath, szCopiedOutFileSB, szCopiedOutFileSB.Capacity);
                                    }
                                    if (bCopyOut)
                                    {
                                        string sResourceTypeValue = GetDocumentAttribute(iProj, iDoc, "ResourceListType");
                                        string sMode = "";
                                        if (sResourceTypeValue.Length > 0)
                                        {
                                            sMode = sResourceTypeValue;
                                        }

                                        if (sMode == "")
                                        {
                                            sMode = "Relative";
                                        }

                                        XmlElement xmlDocumentLevelNode = xmlDocumentSingleSet.CreateElement("Document");
                                        XmlElement xmlFileLevelNode = xmlDocumentSingleSet.CreateElement("Local");

                                        // Unlike CopyOutFilesFromXML, every member that is not
                                        // Absolute is marked ;proj and placed under the PROJ
                                        // directory with no RichProject test. Order also counts
                                        // from 0 rather than 1.
                                        if (sMode == "Absolute")
                                        {
                                            xmlFileLevelNode.SetAttribute("Mode", sMode);
                                            xmlFileLevelNode.SetAttribute("FileDestinationLocation", szEVROVEXProj.ToString() + "\\");
                                        }
                                        else
                                        {
                                            xmlFileLevelNode.SetAttribute("Mode", sMode + ";proj");
                                            xmlFileLevelNode.SetAttribute("FileDestinationLocation", szEVROVEXProj.ToString() + "\\PROJ\\" + szParentProjectPath.Replace("/", "\\") + "\\");
                                        }
                                        xmlFileLevelNode.SetAttribute("FileSourceLocation", szProjPath);
                                        xmlFileLevelNode.SetAttribute("FileName", Path.GetFileName(szCopiedOutFileSB.ToString()));
                                        xmlFileLevelNode.SetAttribute("Order", j.ToString());
                                        xmlFileLevelNode.SetAttribute("Type", "Other");

                                        xmlDocumentLevelNode.AppendChild(xmlFileLevelNode);

                                        xmlRootNode.AppendChild(xmlDocumentLevelNode);

                                    }
                                    else
                                    {
                                        MessageBox.Show(PWWrapper.aaApi_GetLastErrorMessage(),
                                                   "Failed to checkout File", MessageBoxButtons.YesNo, MessageBoxIcon.Question);
                                        // Two prompts appear on failure: the API's last error,
                                        // then the continue question. Only No to the second ends
                                        // the method with false.
                                        if (MessageBox.Show("Failed to Copy Out Set File " + sActualName
                                                    + ".  If you continue the application may not function properly.  Do you want to continue?",
                                                    "Resource Copy Error", MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.No)
                                        {
                                            return false;
                                        }
                                    }


                                    // The root is attached and the file saved after every member,
                                    // so resourcelistset on disk reflects the members processed so
                                    // far. It is written even after a failed copy the user chose
                                    // to skip.
                                    xmlDocumentSingleSet.AppendChild(xmlRootNode);
                                    xmlDocumentSingleSet.Save(szProjPath + "\\resourcelistset");

                                }

                            }
                            // Freed after the member loop. The set document itself is then given
                            // out to the same folder before the comparison runs.
                            PWWrapper.aaApi_DmsDataBufferFree(bufferSetData);

                            string szProjPath2 = PWWrapper.BuildCopyPath(sDatasourceName, szParentProjectPath.ToString());
                            StringBuilder szCopiedOutFileSB2 = new StringBuilder(1024);
                            bCopyOut = PWWrapper.aaApi_GiveOutDocument(Convert.ToInt32(projectno), Convert.ToInt32(szCopiedOutSetFileID), szProjPath2, szCopiedOutFileSB2, szCopiedOutFileSB2.Capacity);

                            if (bCopyOut)
                            {
                                CrossoverLib.ResourceDelta rsrcDelta = new CrossoverLib.ResourceDelta(szProjPath + "\\resourcelistset", "");
                                CrossoverLib.ComparisonResults compResults = new CrossoverLib.ComparisonResults();
                                List<string> cabfiles = null;
                                string returnmessage = rsrcDelta.Compare(ref compResults, false, false, cabfiles);

                                // As in CopyOutFilesFromXML, any result other than Pass asks the
                                // user, and the answer becomes the return value.
                                if (returnmessage != "Pass")
                                {
                                    if (MessageBox.Show(returnmessage +
                                        "  If you continue the application may not function properly.  Do you want to continue?",
                                        "Resource Error", MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.No)
                                    {
                                        return false;
                                    }
                                    else
                                    {
                                        return true;
                                    }
                                }
                                return true;
                            }
                            else
                            {
                                
                                // A failure to give out the set document also leaves the result to
                                // the user's answer.
                                if (MessageBox.Show("Failed to output SET Information for expanding files. If you continue the application may not function properly.  Do you want to continue?",
                                   "Resource Error", MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.No)
                                {
                                    return false;
                                }
                                else
                                {
                                    return true;
                                }
                           }

                        }

                    }
                }
                return true;
            }
            catch (Exception excep)
            {
                MessageBox.Show(excep.Message, "error", MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
            return false;

        }


        /// <summary>
        /// Uses the same set lookup as CopyOutFilesFromSET, but only for sets in iProjectNo named
        /// after the document's base name with _C3DDS appended, so Road.dwg looks for Road_C3DDS.
        /// Each member of every set whose top-level folder matches is copied out with a null
        /// destination. No XML is written and no comparison runs. Unlike the SET variant, it does
        /// not stop at the first matching set.
        /// </summary>
        public bool CopyOutFilesForC3DSET(int iProjectNo, int iDocumentNo, string sXMLFile, string sCopiedOutFile, string sDatasourceName)
        {
            bool bCopyOut = false;
            string projectno = "";
            string szParentProjectSetFile = "";

            try
            {
                if (1 == PWWrapper.aaApi_SelectDocument(iProjectNo, iDocumentNo))
                {

                    StringBuilder szCurrentProjectPath = new StringBuilder(2048);
                    if (PWWrapper.aaApi_GetProjectNamePath(iProjectNo, false, '\\', szCurrentProjectPath, szCurrentProjectPath.Capacity) == false)
                    {
                        return false;
                    }

                    String[] structfolder = szCurrentProjectPath.ToString().Split('\\');

                    string sDocumentName = PWWrapper.aaApi_GetDocumentStringProperty(PWWrapper.DocumentProperty.Name, 0);
                    string sbasename = Path.GetFileNameWithoutExtension(sDocumentName);

                    string sql = string.Format("SELECT o_projectno,o_itemno,o_setno FROM dms_doc where o_settype = 2 and o_projectno = {0} and o_itemname  = '{1}_C3DDS'", iProjectNo, sbasename.Replace("'", "''"));
                    int iColumnCount = 0;
                    int iRows = PWWrapper.aaApi_SqlSelect(sql, IntPtr.Zero, ref iColumnCount);

                    for (int i = 0; i < iRows; i++)
                    {
                        projectno = PWWrapper.aaApi_SqlSelectGetData(i, 0);
                        PWWrapper.aaApi_SqlSelectGetData(i, 1);
                        szParentProjectSetFile = PWWrapper.aaApi_SqlSelectGetData(i, 2);

                        StringBuilder szParentProjectPath = new StringBuilder(2048);
                        if (PWWrapper.aaApi_GetProjectNamePath(Convert.ToInt32(projectno), false, '\\', szParentProjectPath, szParentProjectPath.Capacity) == false)
                        {
                            continue;
                        }

                        string[] parentfolders = szParentProjectPath.ToString().Split('\\');
                        string szProjPath="";
                        if (parentfolders[0] == structfolder[0])
                        {
                            IntPtr bufferSetData = PWWrapper.aaApi_SelectSetDataBuffer(Convert.ToInt32(szParentProjectSetFile));
                            if (bufferSetData != IntPtr.Zero)
                            {
                                for (int j = 0; j < PWWrapper.aaApi_DmsDataBufferGetCount(bufferSetData); j++)
                                {

                                    // retrieve the set document data
                                    int iProj = PWWrapper.aaApi_DmsDataBufferGetNumericProperty(bufferSetData, 6, j);
                                    int iDoc = PWWrapper.aaApi_DmsDataBufferGetNumericProperty(bufferSetData, 7, j);

                                    PWWrapper.aaApi_SelectDocument(iProj, iDoc);
                                    string sActualName = PWWrapper.aaApi_GetDocumentStringProperty(PWWrapper.DocumentProperty.Name, 0);

                                    // checkout or copy out locally
                                    szProjPath = null;

                                    
                                    StringBuilder szCopiedOutFileSB = new StringBuilder(1024);

                                    bCopyOut = false; // Copy file only if needed
                                    // We should never return "*remote doucment* to copy" let's just check if not

                                    if (sActualName.Length > 0)
                                    {
                                        bCopyOut = PWWrapper.aaApi_CopyOutDocument(iProj, iDoc, szProjPath, szCopiedOutFileSB, szCopiedOutFileSB.Capacity);
                                    }
                                    // A failed copy, including a member with an empty name, shows
                                    // the last error and then asks whether to continue. Only No
                                    // aborts with false.
                                    if (bCopyOut == false)
                                    {
                                        MessageBox.Show(PWWrapper.aaApi_GetLastErrorMessage(),
                                                  "Failed to copy out File", MessageBoxButtons.YesNo, MessageBoxIcon.Question);
                                        if (MessageBox.Show("Failed to Copy Out Set File " + sActualName
                                                    + ".  If you continue the application may not function properly.  Do you want to continue?",
                                                    "Resource Copy Error", MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.No)
                                        {
                                            return false;
                                        }
                                    }
 
                                }
                            }
                            PWWrapper.aaApi_DmsDataBufferFree(bufferSetData);
                        }
                    }
                }
                return true;
            }
            catch (Exception excep)
            {
                MessageBox.Show(excep.Message, "error", MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
            return false;

        }

        /// <summary>
        /// Removes the local copies of every document listed in a resource list. After the same
        /// Enabled check as CopyOutFilesFromXML, it gives out the list, parses it and purges each
        /// Document entry's copy for the current user. A failed purge is reported by file name but
        /// does not stop the loop, and the final message appears regardless. Returns true unless
        /// setup fails or an exception occurs.
        /// </summary>
        public bool PurgeFilesFromXML(int iProjectNo, int iDocumentNo, string sXMLFile, string sCopiedOutFile, string sDatasourceName)
        {
            try
            {
                if (GetHLMReg(RESOURCELIST_ENABLE, "Enabled").ToUpper() == "FALSE")
                {
                    return true;
                }

                StringBuilder szProjPathSB = new StringBuilder(2048);
                if (PWWrapper.aaApi_GetProjectNamePath(iProjectNo, false, '\\', szProjPathSB, szProjPathSB.Capacity) == false)
                {
                    MessageBox.Show("ResourceList Error - " + PWWrapper.aaApi_GetLastErrorMessage(),
                                    "ResourceList Purge Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return false;
                }

                string sPath = PWWrapper.BuildCopyPath(sDatasourceName,  szProjPathSB.ToString());

                StringBuilder szCopiedOutFileSB = new StringBuilder(1024);

                if (PWWrapper.aaApi_GiveOutDocument(iProjectNo, iDocumentNo, sPath, szCopiedOutFileSB, szCopiedOutFileSB.Capacity) == false)
                {
                    MessageBox.Show("Error Getting Copy of ResourceList - " + PWWrapper.aaApi_GetLastErrorMessage(),
                      "ResourceList Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return false;
                }
                    
                
                string sProjectNo = GetRichProjectProperty(iProjectNo, "PROJECT_Project_Number");

                int bufferLength = 5;
                StringBuilder szEVROVEXProj = new StringBuilder(bufferLength);

                PWWrapper.GetEnvironmentVariable("SystemDrive", szEVROVEXProj, (uint)bufferLength);

                //we don't need to copyout the resources at this moment, we will just retrieve the file names in memory

                XmlDocument xmlDoc = new XmlDocument();

                try
                {
                    xmlDoc.Load(szCopiedOutFileSB.ToString());
                }
                catch
                {
                    MessageBox.Show("The file does not appear to be a ResourceList type file.",
                                    "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return false;
                }

                System.Xml.XmlNodeList docNodes = xmlDoc.GetElementsByTagName("Document");
            
                for (int x = 0; x < docNodes.Count; x++)
                {
                    string sProjNo = ((XmlElement)docNodes[x]).GetAttribute("ProjectNumber");
                    string sDocNo = ((XmlElement)docNodes[x]).GetAttribute("DocumentNumber");

                    // ProjectNumber and DocumentNumber must be numeric. An empty or bad value
                    // throws FormatException and ends the method through the outer catch, leaving
                    // later entries unpurged.
                    if (PWWrapper.aaApi_PurgeDocumentCopy(Convert.ToInt32(sProjNo), Convert.ToInt32(sDocNo), PWWrapper.aaApi_GetCurrentUserId()) == false)
                    {
                        XmlNodeList attrNodes = ((XmlElement)docNodes[x]).SelectNodes("General");
                        string sFileName = GetXMLValue(attrNodes, "GeneralAttribute", "FileName"); ;
                        MessageBox.Show("Failed to Purged local file " + sFileName,
                                        "ResourceList Purge status", MessageBoxButtons.OK, MessageBoxIcon.Information);
                    }
                }


                MessageBox.Show("Purged local files.",
                                "ResourceList Purge status", MessageBoxButtons.OK, MessageBoxIcon.Information);

                return true;
            }
            catch (Exception excep)
            {
                MessageBox.Show(excep.Message, "error", MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
            return false;

        }

        /// <summary>
        /// Returns a string attribute of the rich project that contains the folder. It returns an
        /// empty string when there is no single rich project, no loadable instance, no attribute id
        /// or no value. The attribute id is looked up by name. If that gives 0, the name is retried
        /// with PROJECT_ prepended and spaces turned into underscores, so Project Number becomes
        /// PROJECT_Project_Number.
        /// </summary>
        private string GetRichProjectProperty(int iProjectId, string sAttributeName)
        {
            string strValue = "";
            IntPtr bufferRichProject = PWWrapper.aaApi_SelectRichProjectOfFolder(iProjectId);
            if (bufferRichProject != IntPtr.Zero)
            {
                if (PWWrapper.aaApi_DmsDataBufferGetCount(bufferRichProject) == 1)
                {
                    int richId = PWWrapper.aaApi_DmsDataBufferGetNumericProperty(bufferRichProject, 28, 0);
                    int richEnvTableId = PWWrapper.aaApi_DmsDataBufferGetNumericProperty(bufferRichProject, 31, 0);

                    IntPtr bufferInstance = PWWrapper.aaOApi_LoadInstanceByIds(richId, richEnvTableId, 0);
                    if (bufferInstance != IntPtr.Zero)
                    {
                        int richAttrId = PWWrapper.GetAttrIDFromName(sAttributeName);
                        if (richAttrId == 0)
                        {
                            string szAttributeValue = string.Format("PROJECT_{0}", sAttributeName).Replace(" ", "_");
                            richAttrId = PWWrapper.GetAttrIDFromName(szAttributeValue);
                        }

                        if (richAttrId > 0)
                        {
                            StringBuilder szBuf = new StringBuilder(1024);
                            if (PWWrapper.aaOApi_GetInstanceAttrStrValue(bufferInstance, richAttrId, 0, szBuf, szBuf.Capacity))
                            {
                                strValue = szBuf.ToString();
                            }
                        }
                    }
                }

                PWWrapper.aaApi_DmsDataBufferFree(bufferRichProject);
            }

            return (strValue);
        }

        /// <summary>
        /// Appends a Document entry describing one stored document to the list open in the editor,
        /// whose path comes from chResourceList. The entry carries the attributes
        /// CopyOutFilesFromXML reads: ProjectNumber, DocumentNumber, DatasourceName, RichProject,
        /// ProjectPath, Mode, Order, Type, and a General block with FileName. It is built in a
        /// separate XmlDocument, then imported and saved. Nothing is saved when the document cannot
        /// be selected.
        /// </summary>
        public bool WriteDocumentDetailsToXML(int iProjectNo, int iDocumentNo, string sXMLFile, string sCopiedOutFile, string sDatasourceName)
        {
            try
            {
                int bufferLength = 1024;
                StringBuilder envBuilder = new StringBuilder(bufferLength);
                uint bufferSize;
                bufferSize = PWWrapper.GetEnvironmentVariable("chResourceList", envBuilder, (uint)bufferLength);
                // bufferSize is unsigned, so this test is true only when it is zero, meaning no
                // editor path is recorded.
                if (bufferSize <= 0)
                {
                    MessageBox.Show("The ResourecList Editor does not have the file open.",
                        "ResouceList Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return false;
                }

                XmlDocument xmlDoc = new XmlDocument();
                XmlDocument singleRowDoc = new XmlDocument();


                xmlDoc.Load(envBuilder.ToString());

                System.Xml.XmlNodeList docNodes = xmlDoc.GetElementsByTagName("Document");

                // let's start by getting the project specific data.

                string isRichProject = "false";

                // Here the rich-project test checks only that the buffer is non-zero; the row
                // count is not examined. A true value later makes CopyOutFilesFromXML place the
                // file under the PROJ directory.
                IntPtr bufferRichProject = PWWrapper.aaApi_SelectRichProjectOfFolder(iProjectNo);
                if (bufferRichProject != IntPtr.Zero)
                {
                    isRichProject = "true";
                    PWWrapper.aaApi_DmsDataBufferFree(bufferRichProject);
                }

                //setup the initial asbtracts
                singleRowDoc.LoadXml("<Document></Document>");
               
                // The numbers are written as plain integers so that Convert.ToInt32 in
                // CopyOutFilesFromXML and PurgeFilesFromXML can read them back.
                singleRowDoc.DocumentElement.SetAttribute("ProjectNumber", string.Format("{0}", iProjectNo));
                singleRowDoc.DocumentElement.SetAttribute("DocumentNumber", string.Format("{0}", iDocumentNo));
                singleRowDoc.DocumentElement.SetAttribute("DatasourceName", sDatasourceName);
                singleRowDoc.DocumentElement.SetAttribute("RichProject", isRichProject);

                StringBuilder szProjPath = new StringBuilder(2048);
                // When the path cannot be read, ProjectPath is omitted, and the copy-out later
                // builds destinations from an empty project path.
                if (PWWrapper.aaApi_GetProjectNamePath(iProjectNo, false, '\\', szProjPath, szProjPath.Capacity) == true)
                {

                    singleRowDoc.DocumentElement.SetAttribute("ProjectPath", szProjPath.ToString());

                }

                //get the resource type of the file and validate that we are dealing with an actual resourcelist
                string sResourceTypeValue = GetDocumentAttribute(iProjectNo, iDocumentNo, "ResourceListType");
                // Mode comes from the document's ResourceListType attribute, or Relative when that
                // is empty. CopyOutFilesFromXML applies the same rule again at copy time.
                string sMode = "";

                if (sResourceTypeValue.Length > 0)
                {
                    sMode = sResourceTypeValue;
                }

                if (sMode == "")
                {
                    sMode = "Relative";
                }

                singleRowDoc.DocumentElement.SetAttribute("Mode", sMode);

                // Order is one past the current entry count, which places the new entry last: a
                // list with three Document entries gives the new one Order 4.
                singleRowDoc.DocumentElement.SetAttribute("Order", string.Format("{0}", docNodes.Count + 1));


                if (1 == PWWrapper.aaApi_SelectDocument(iProjectNo, iDocumentNo))
                {

                    string szFileName = PWWrapper.aaApi_GetDocumentStringProperty(PWWrapper.DocumentProperty.FileName, 0);

                    string szFileExtension = Path.GetExtension(szFileName);

                    // Type is CAB for .cab files and Other otherwise. An .xml file becomes
                    // RegmanXML only when the user answers Yes, which makes CopyOutFilesFromXML
                    // run the registry console after copying it.
                    if (szFileExtension.ToUpper() == ".CAB")
                    {
                        singleRowDoc.DocumentElement.SetAttribute("Type", "CAB");
                    }
                    else
                    {
                        singleRowDoc.DocumentElement.SetAttribute("Type", "Other");
                    }

                    if (szFileExtension.ToUpper() == ".XML")
                    {
                        if (MessageBox.Show("Is " + szFileName + " a Regman type XML file?",
                                     "ResourceList Editor", MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
                        {
                            singleRowDoc.DocumentElement.SetAttribute("Type", "RegmanXML");
                        }
                    }

                    //ok lets go through some of th GPM's manually entering what we need, seems simplier
                    //than the hook class or copoout examples from PWIDKS.
                    XmlElement generalNode = singleRowDoc.CreateElement("General");
                    // Every property is read at selection index 0, the document selected just
                    // above. The FileName entry is what CopyOutFilesFromXML and PurgeFilesFromXML
                    // read back through GetXMLValue.
                    AddSubNode(ref generalNode, "GeneralAttribute", "Name", "DocumentName", PWWrapper.aaApi_GetDocumentStringProperty(PWWrapper.DocumentProperty.Name, 0));
                    AddSubNode(ref generalNode, "GeneralAttribute", "Name", "Description", PWWrapper.aaApi_GetDocumentStringProperty(PWWrapper.DocumentProperty.Desc, 0));
                    AddSubNode(ref generalNode, "GeneralAttribute", "Name", "FileName", PWWrapper.aaApi_GetDocumentStringProperty(PWWrapper.DocumentProperty.FileName, 0));
                    AddSubNode(ref generalNode, "GeneralAttribute", "Name", "Version", PWWrapper.aaApi_GetDocumentStringProperty(PWWrapper.DocumentProperty.Version, 0));
                    AddSubNode(ref generalNode, "GeneralAttribute", "Name", "CreateTime", PWWrapper.aaApi_GetDocumentStringProperty(PWWrapper.DocumentProperty.CreateTime, 0));
                    AddSubNode(ref generalNode, "GeneralAttribute", "Name", "DMSDate", PWWrapper.aaApi_GetDocumentStringProperty(PWWrapper.DocumentProperty.DMSDate, 0));
                    AddSubNode(ref generalNode, "GeneralAttribute", "Name", "FileUpdateTime", PWWrapper.aaApi_GetDocumentStringProperty(PWWrapper.DocumentProperty.FileUpdateTime, 0));
                    AddSubNode(ref generalNode, "GeneralAttribute", "Name", "UpdateTime", PWWrapper.aaApi_GetDocumentStringProperty(PWWrapper.DocumentProperty.UpdateTime, 0));

                    singleRowDoc.DocumentElement.AppendChild(generalNode);

                    // ImportNode with deep set to true copies the element and its General children
                    // into the list's document, because a node owned by another XmlDocument cannot
                    // be appended directly.
                    XmlNode thisNode = xmlDoc.ImportNode(singleRowDoc.DocumentElement, true);

                    xmlDoc.DocumentElement.AppendChild(thisNode);
                    // Saved straight back to the editor's checked-out file, at the path stored in
                    // chResourceList.
                    xmlDoc.Save(envBuilder.ToString());
                }

                return true;
            }
            catch (Exception excep)
            {
                MessageBox.Show(excep.Message, "something wrong",MessageBoxButtons.YesNo, MessageBoxIcon.Question);
            };


            return false;

        }

        /// <summary>
        /// Looks up one column value of a document's linked database record by column name,
        /// ignoring case. The selection returns the record count and writes the column count into
        /// iLinkCount. Each record is scanned in turn, and break leaves only the column loop, so
        /// when several records have the column the last one wins. Returns an empty string when the
        /// project has no environment table or no column matches.
        /// </summary>
        private string GetDocumentAttribute(int iProjectId, int iDocumentNo, string sAttributeName)
        {
            string strAttrValue = "";

            int iDesignIndex=0, iEnvTableId=0,iColumnCount=0;
            if (PWWrapper.aaApi_GetEnvTableInfoByProject(iProjectId, ref iDesignIndex, ref iEnvTableId, ref iColumnCount))
            {

                int iLinkCount = 0;

                int iLinkDataCount = PWWrapper.aaApi_SelectLinkDataByObject(iEnvTableId, PWWrapper.ObjectTypeForLinkData.Document, iProjectId,
                                                       iDocumentNo, null, ref iLinkCount, null, PWWrapper.LinkDataSelectFlags.Record);

                for (int z = 0; z < iLinkDataCount; z++)
                {
                    
                    for (int y = 0; y < iLinkCount; y++)
                    {
                        string sColumnName = PWWrapper.aaApi_GetLinkDataColumnStringProperty(PWWrapper.LinkDataProperty.ColumnName, y);
                        string value = PWWrapper.aaApi_GetLinkDataColumnValue(z,y);
                        if (sColumnName.Length > 0)
                        {
                            if (string.Compare(sColumnName, sAttributeName, StringComparison.InvariantCultureIgnoreCase) == 0)
                            {
                                strAttrValue = value;
                                break;
                            }
                        }

                    }
                
                }
            }
            
            return (strAttrValue);
        }

        #endregion


        #endregion
	
	}
}
