using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace SybeVik
{
    /// <summary>
    /// IxsaLin's bar, which draws a value, with a marquee mode added: a block that runs across the
    /// track one step per UpdateMarquee call.
    /// </summary>
    public class GSProgressBar : IxsaLin.GSProgressBar
    {
        public enum GSPB_MODES
        {
            GS_VALUE = 0,
            GS_MARQUEE = 1
        }

        private const int MarqueeStep = 2;
        private GSPB_MODES m_Mode = GSPB_MODES.GS_VALUE;
        private int m_MarqueePos;

        public GSPB_MODES Mode
        {
            get { return m_Mode; }
            set
            {
                m_Mode = value;
                Invalidate();
            }
        }

        /// <summary>
        /// Puts the block at iStart pixels into the track.
        /// </summary>
        public void StartMarquee(int iStart)
        {
            m_MarqueePos = iStart;
            Invalidate();
        }

        /// <summary>
        /// Moves the block one step, wrapping at the end of the track, repaints the bar and lets
        /// the window that holds it handle its waiting messages, such as a click on Cancel.
        /// </summary>
        public void UpdateMarquee()
        {
            m_MarqueePos += MarqueeStep;
            if (m_MarqueePos > ClientRectangle.Width - 6) m_MarqueePos = 0;
            Refresh();
            Application.DoEvents();
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            if (m_Mode != GSPB_MODES.GS_MARQUEE)
            {
                base.OnPaint(e);
                return;
            }
            Graphics g = e.Graphics;
            Rectangle track = new Rectangle(3, 3, ClientRectangle.Width - 6, ClientRectangle.Height - 6);
            g.Clear(GSBackcolor);
            g.FillRectangle(Brushes.White, track);
            // The block is a quarter of the track wide and is cut off where the track ends.
            Rectangle block = new Rectangle(track.X + m_MarqueePos, track.Y, track.Width / 4, track.Height);
            block.Intersect(track);
            if (block.Width > 0 && block.Height > 0)
            {
                using (var brush = new LinearGradientBrush(block, Color.FromArgb(30, 200, 200), Color.FromArgb(15, 20, 20), LinearGradientMode.Vertical))
                {
                    g.FillRectangle(brush, block);
                }
            }
        }
    }
}
