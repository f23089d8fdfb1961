using System.Drawing;
using System.Windows.Forms;

namespace TALDARIO
{
    /// <summary>Small window with a bar that shows how far the DWARF analysis has come, 0 to 100.</summary>
    public class ProgressForm : Form
    {
        private readonly ProgressBar progressBar = new ProgressBar { Dock = DockStyle.Fill };

        public ProgressForm()
        {
            Text = "ELF analysis";
            FormBorderStyle = FormBorderStyle.FixedToolWindow;
            StartPosition = FormStartPosition.CenterScreen;
            ShowInTaskbar = false;
            ClientSize = new Size(320, 24);
            Controls.Add(progressBar);
        }

        public void SetValue(int value)
        {
            progressBar.Value = value;
            progressBar.Refresh();
        }
    }
}
