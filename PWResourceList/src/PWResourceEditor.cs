/*
 * Loads the list file into an XmlDocument and gives each ListView row, as its Tag, the Document
 * element it shows, so Apply and Remove edit that element in place. Every edit renumbers the
 * Orders, saves the whole document and loads it again, which rebuilds all rows and records the
 * file's write time. A 500 ms timer compares that time with the file's and reloads when they
 * differ, which is how entries written by other calls appear. Closing by any route runs CloseList,
 * which saves, checks the document in and clears chResourceList.
 */
using System;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Xml;

namespace PWResourceList
{
    // The ResourceList editor: shows the list's Document entries, lets the user set Order, Type and
    // Mode or remove an entry (each change is saved at once), shows entries that other commands add
    // to the file while it is open, and on closing saves the list and checks the document back in.
    // It keeps the Orders 1 to the number of entries, which CopyOutFilesFromXML visits.
    public class PWResourceEditor : Form
    {
        private readonly string sFile;
        private readonly int iProjectNo, iDocumentNo;
        private XmlDocument xmlDoc = new XmlDocument();
        /// <summary>
        /// UTC write time recorded at the last load. SaveList loads again straight after saving, so
        /// the editor's own saves never look like outside changes to the timer or CloseList.
        /// </summary>
        private DateTime loadedTime;
        private readonly ListView listEntries = new ListView { View = View.Details, FullRowSelect = true, HideSelection = false, MultiSelect = false, Location = new Point(12, 12), Size = new Size(560, 260) };
        /// <summary>
        /// Each LoadList resets Maximum to the entry count, so an Order can never be set beyond the
        /// last place.
        /// </summary>
        private readonly NumericUpDown numOrder = new NumericUpDown { Location = new Point(12, 284), Width = 60, Minimum = 1, Maximum = 9999 };
        private readonly ComboBox comboType = new ComboBox { Location = new Point(84, 284), Width = 120, DropDownStyle = ComboBoxStyle.DropDownList };
        private readonly ComboBox comboMode = new ComboBox { Location = new Point(216, 284), Width = 120, DropDownStyle = ComboBoxStyle.DropDownList };
        private readonly Button buttonApply = new Button { Text = "Apply", Location = new Point(348, 283), Width = 100 };
        private readonly Button buttonRemove = new Button { Text = "Remove", Location = new Point(460, 283), Width = 100 };
        private readonly Button buttonClose = new Button { Text = "Close", Location = new Point(460, 312), Width = 100 };
        private readonly Timer timerReload = new Timer { Interval = 500 };

        public PWResourceEditor(string sXMLFile, int iProjectNo, int iDocumentNo)
        {
            sFile = sXMLFile;
            this.iProjectNo = iProjectNo;
            this.iDocumentNo = iDocumentNo;
            Text = "ResourceList Editor - " + Path.GetFileName(sXMLFile);
            ClientSize = new Size(584, 348);
            listEntries.Columns.Add("Order", 60);
            listEntries.Columns.Add("File name", 260);
            listEntries.Columns.Add("Type", 110);
            listEntries.Columns.Add("Mode", 110);
            comboType.Items.AddRange(new object[] { "Other", "CAB", "RegmanXML", "CopyOut", "Execute" });
            comboMode.Items.AddRange(new object[] { "Relative", "Absolute", "FirstTime", "EveryTime" });
            Controls.AddRange(new Control[] { listEntries, numOrder, comboType, comboMode, buttonApply, buttonRemove, buttonClose });
            CancelButton = buttonClose;
            listEntries.SelectedIndexChanged += (sender, e) => ShowSelected();
            buttonApply.Click += (sender, e) => ApplySelected();
            buttonRemove.Click += (sender, e) => RemoveSelected();
            buttonClose.Click += (sender, e) => Close();
            timerReload.Tick += (sender, e) => { if (File.GetLastWriteTimeUtc(sFile) != loadedTime) LoadList(); };
            // Hooked to FormClosed rather than to the Close button, so Escape or the window's own
            // close also saves and checks in.
            FormClosed += (sender, e) => CloseList();
            LoadList();
            timerReload.Start();
        }

        private XmlElement Selected
        {
            // MultiSelect is off, so at most one row is selected; with none this is null and every
            // action returns early.
            get { return listEntries.SelectedItems.Count == 1 ? (XmlElement)listEntries.SelectedItems[0].Tag : null; }
        }

        private void LoadList()
        {
            xmlDoc = new XmlDocument();
            // Load throws on a file that is not XML, and in the constructor that leaves the editor
            // uncreated.
            xmlDoc.Load(sFile);
            loadedTime = File.GetLastWriteTimeUtc(sFile);
            listEntries.Items.Clear();
            // Rows follow the elements' sequence in the file, not their Order values.
            foreach (XmlElement entry in xmlDoc.GetElementsByTagName("Document"))
            {
                XmlNode fileName = entry.SelectSingleNode("General/GeneralAttribute[@Name='FileName']");
                var item = new ListViewItem(new[] { entry.GetAttribute("Order"), fileName == null ? "" : fileName.InnerText, entry.GetAttribute("Type"), entry.GetAttribute("Mode") });
                item.Tag = entry;
                listEntries.Items.Add(item);
            }
            // Math.Max keeps Maximum at 1 for an empty list, since Minimum is 1.
            numOrder.Maximum = Math.Max(listEntries.Items.Count, 1);
        }

        private void ShowSelected()
        {
            if (Selected == null) return;
            int order;
            // An Order of "7" with three entries shows 3; an empty or unparsable Order, or 0,
            // shows 1.
            numOrder.Value = Math.Min(int.TryParse(Selected.GetAttribute("Order"), out order) ? Math.Max(order, 1) : 1, numOrder.Maximum);
            comboType.SelectedItem = Selected.GetAttribute("Type");
            comboMode.SelectedItem = Selected.GetAttribute("Mode");
        }

        private void ApplySelected()
        {
            if (Selected == null) return;
            // Renumbering runs before the attributes are set. Selected still returns the same
            // element because nothing reloads until SaveList.
            Renumber(Selected, (int)numOrder.Value);
            if (comboType.SelectedItem != null) Selected.SetAttribute("Type", comboType.SelectedItem.ToString());
            if (comboMode.SelectedItem != null) Selected.SetAttribute("Mode", comboMode.SelectedItem.ToString());
            SaveList();
        }

        private void RemoveSelected()
        {
            if (Selected == null) return;
            // Renumber then closes the gap: Orders 1, 2, 3 with the second removed become 1, 2.
            Selected.ParentNode.RemoveChild(Selected);
            Renumber(null, 0);
            SaveList();
        }

        // Numbers the entries 1 to N in the sequence of their Orders, with moved put at place order.
        private void Renumber(XmlElement moved, int order)
        {
            int value;
            // Unparsable Orders sort as 0, ahead of all others; OrderBy is stable, so equal Orders
            // keep their file sequence.
            var entries = xmlDoc.GetElementsByTagName("Document").Cast<XmlElement>().Where(entry => entry != moved)
                .OrderBy(entry => int.TryParse(entry.GetAttribute("Order"), out value) ? value : 0).ToList();
            // The order is at most the entry count, so order - 1 is at most the number of the
            // others. Example: A=1, B=2, C=3 with C moved to 2 sorts A, B, inserts C at index 1
            // and gives A=1, C=2, B=3.
            if (moved != null) entries.Insert(order - 1, moved);
            for (int i = 0; i < entries.Count; i++)
                entries[i].SetAttribute("Order", (i + 1).ToString());
        }

        private void SaveList()
        {
            xmlDoc.Save(sFile);
            LoadList();
        }

        private void CloseList()
        {
            timerReload.Stop();
            // Picks up entries written since the last load first, so the final save does not
            // overwrite them with an older copy.
            if (File.GetLastWriteTimeUtc(sFile) != loadedTime) LoadList();
            xmlDoc.Save(sFile);
            if (!PWWrapper.aaApi_CheckInDocument(iProjectNo, iDocumentNo))
                MessageBox.Show(PWWrapper.aaApi_GetLastErrorMessage(), "Failed to check in the ResourceList", MessageBoxButtons.OK, MessageBoxIcon.Error);
            PWWrapper.SetEnvironmentVar("chResourceList", "");
        }
    }
}
