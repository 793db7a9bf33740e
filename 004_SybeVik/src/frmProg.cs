/*
 * Builds a borderless progress window in code: a white caption, a marquee-capable bar and a Cancel
 * button on a black 380 by 96 client area. Clicking Cancel sets a flag that CancelledOP reports
 * and then closes the window.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace SybeVik
{
    /// <summary>
    /// The progress window: a caption, the bar and a Cancel button, laid out as IxsaLin's frmProg.
    /// </summary>
    public class frmProg : Form
    {
        /// <summary>
        /// Internal, so other code in this assembly can reach these three controls directly.
        /// </summary>
        internal Label Label = new Label();
        internal GSProgressBar prog = new GSProgressBar();
        internal Button btnCancel = new Button();
        private bool m_Cancelled = false;

        public frmProg()
        {
            Label.ForeColor = Color.White;
            Label.Location = new Point(12, 8);
            Label.Size = new Size(356, 16);
            prog.BackColor = Color.Gray;
            prog.GSBackcolor = Color.Gray;
            prog.Location = new Point(12, 29);
            prog.Size = new Size(356, 18);
            btnCancel.Location = new Point(135, 56);
            btnCancel.Size = new Size(115, 28);
            btnCancel.Text = "Cancel";
            btnCancel.BackColor = SystemColors.Control;
            btnCancel.Click += btnCancel_Click;
            BackColor = Color.Black;
            ClientSize = new Size(380, 96);
            ControlBox = false;
            FormBorderStyle = FormBorderStyle.None;
            ShowInTaskbar = false;
            // With a manual start position the window appears wherever Location puts it, and the
            // constructor does not set Location.
            StartPosition = FormStartPosition.Manual;
            Controls.Add(Label);
            Controls.Add(prog);
            Controls.Add(btnCancel);
        }

        public bool KeepOnTop
        {
            get { return TopMost; }
            set { TopMost = value; }
        }

        /// <summary>
        /// Read-only: only the Cancel handler sets the flag and nothing resets it, so one form
        /// records at most one cancellation.
        /// </summary>
        public bool CancelledOP
        {
            get { return m_Cancelled; }
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            // Set before closing so a caller polling CancelledOP later still sees the cancellation.
            m_Cancelled = true;
            Close();
        }
    }
}
