/*
 * A fixed dialog whose four properties pass straight through to a file label, a progress bar and a
 * status label. The code that copies out documents drives it through them and calls Refresh
 * between steps. It has no buttons or handlers of its own.
 */
using System.Drawing;
using System.Windows.Forms;

namespace PWResourceList
{
    // Progress of copying out the resource list's documents.
    public class frmStatus : Form
    {
        private readonly ProgressBar progressBar = new ProgressBar { Location = new Point(12, 36), Size = new Size(360, 20) };
        private readonly Label labelFile = new Label { Location = new Point(12, 12), Size = new Size(360, 20) };
        /// <summary>
        /// This text shows until a caller sets ProgressStatus.
        /// </summary>
        private readonly Label labelStatus = new Label { Location = new Point(12, 62), Size = new Size(360, 20), Text = "Copying out resources..." };

        public frmStatus()
        {
            Text = "ResourceList";
            ClientSize = new Size(384, 92);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterScreen;
            Controls.AddRange(new Control[] { labelFile, progressBar, labelStatus });
        }

        // Under Mono, Form.Refresh() repaints the progress bar but not the labels, so they are
        // repainted too.
        public override void Refresh()
        {
            base.Refresh();
            labelFile.Refresh();
            labelStatus.Refresh();
        }

        public int ProgressValue
        {
            get { return progressBar.Value; }
            // ProgressBar throws on a Value outside 0 to Maximum. So ProgressMax has to be set
            // before the value climbs past the default Maximum of 100.
            set { progressBar.Value = value; }
        }

        public int ProgressMax
        {
            get { return progressBar.Maximum; }
            set { progressBar.Maximum = value; }
        }

        public string ProgressLabel
        {
            get { return labelFile.Text; }
            set { labelFile.Text = value; }
        }

        public string ProgressStatus
        {
            get { return labelStatus.Text; }
            set { labelStatus.Text = value; }
        }
    }
}
