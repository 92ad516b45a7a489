/*
 * Reads the whole text file when constructed and shows it read-only. Return presses the confirm
 * button (the AcceptButton, focused first) and Escape the close button (the CancelButton). However
 * the form closes, FormClosed writes chReadInstructions from the confirmed flag, which only the
 * confirm button sets.
 */
using System.Drawing;
using System.IO;
using System.Windows.Forms;

namespace PWResourceList
{
    // Shows the project instructions; confirming sets chReadInstructions to "true", closing
    // without confirming sets it to "false".
    public class frmBrowser : Form
    {
        private bool confirmed;

        public frmBrowser(string sPath)
        {
            Text = "Project Instructions";
            ClientSize = new Size(640, 480);
            StartPosition = FormStartPosition.CenterScreen;
            var text = new TextBox { Multiline = true, ReadOnly = true, ScrollBars = ScrollBars.Both, Dock = DockStyle.Fill, Text = File.ReadAllText(sPath) };
            var confirm = new Button { Text = "I have read and agree to these instructions", Dock = DockStyle.Bottom, Height = 30 };
            var close = new Button { Text = "Close", Dock = DockStyle.Bottom, Height = 30 };
            confirm.Click += (sender, e) => { confirmed = true; Close(); };
            close.Click += (sender, e) => Close();
            // The fill box is added first, so it takes only the space that the two bottom-docked
            // buttons leave.
            Controls.AddRange(new Control[] { text, close, confirm });
            AcceptButton = confirm;
            CancelButton = close;
            ActiveControl = confirm;
            FormClosed += (sender, e) => PWWrapper.SetEnvironmentVar("chReadInstructions", confirmed ? "true" : "false");
        }
    }
}
