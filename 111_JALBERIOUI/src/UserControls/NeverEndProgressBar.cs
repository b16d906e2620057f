using System;
using System.Drawing;
using System.Windows.Forms;

namespace JALBERIO.UI.UserControls
{
    /// <summary>
    /// Progress bar for operations of unknown length: a point runs along the bar while AutoProgress
    /// is on. NormalImage is tiled as the track and PointImage drawn at Position (pixels from the
    /// left); without images the track is the back colour and the point a highlight block.
    /// </summary>
    public class NeverEndProgressBar : Control
    {
        /// <summary>
        /// How the point moves: round and round, or back and forth.
        /// </summary>
        public enum OSProgressStyleConstants
        {
            Continuous = 0,
            LeftAndRight = 1,
        }

        /// <summary>
        /// How the point is drawn: in steps of its own width, or pixel by pixel.
        /// </summary>
        public enum OSProgressTypeConstants
        {
            Graphic = 0,
            Smooth = 1,
        }

        private const int K_TIMER_INTERVAL = 40;

        private Timer m_oTimer;
        private bool m_bAutoProgress;
        private int m_nAutoProgressSpeed = 100;
        private Image m_oNormalImage;
        private Image m_oPointImage;
        private int m_nPosition;
        private int m_nDirection = 1;
        private OSProgressStyleConstants m_eProgressStyle = OSProgressStyleConstants.Continuous;
        private OSProgressTypeConstants m_eProgressType = OSProgressTypeConstants.Graphic;

        public NeverEndProgressBar()
        {
            this.SetStyle(ControlStyles.UserPaint | ControlStyles.AllPaintingInWmPaint | ControlStyles.ResizeRedraw, true);
            m_oTimer = new Timer();
            m_oTimer.Interval = K_TIMER_INTERVAL;
            m_oTimer.Tick += new EventHandler(m_oTimer_Tick);
        }

        /// <summary>
        /// Moves the point by itself while true.
        /// </summary>
        public bool AutoProgress
        {
            get { return m_bAutoProgress; }
            set
            {
                m_bAutoProgress = value;
                m_oTimer.Enabled = value;
            }
        }

        /// <summary>
        /// Pixels per second the point runs while AutoProgress is on.
        /// </summary>
        public int AutoProgressSpeed
        {
            get { return m_nAutoProgressSpeed; }
            set { m_nAutoProgressSpeed = value; }
        }

        public Image NormalImage
        {
            get { return m_oNormalImage; }
            set
            {
                m_oNormalImage = value;
                this.Invalidate();
            }
        }

        public Image PointImage
        {
            get { return m_oPointImage; }
            set
            {
                m_oPointImage = value;
                this.Invalidate();
            }
        }

        public int Position
        {
            get { return m_nPosition; }
            set
            {
                m_nPosition = value;
                this.Invalidate();
            }
        }

        public OSProgressStyleConstants ProgressStyle
        {
            get { return m_eProgressStyle; }
            set
            {
                m_eProgressStyle = value;
                m_nDirection = 1;
            }
        }

        public OSProgressTypeConstants ProgressType
        {
            get { return m_eProgressType; }
            set
            {
                m_eProgressType = value;
                this.Invalidate();
            }
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            Graphics g = e.Graphics;
            int nHeight = this.ClientSize.Height;

            using (SolidBrush oBack = new SolidBrush(this.BackColor))
            {
                g.FillRectangle(oBack, this.ClientRectangle);
            }
            if (m_oNormalImage != null)
            {
                for (int x = 0; x < this.ClientSize.Width; x += m_oNormalImage.Width)
                {
                    g.DrawImage(m_oNormalImage, x, 0, m_oNormalImage.Width, nHeight);
                }
            }

            int nPointWidth = pGetPointWidth();
            int nX = m_nPosition;
            if (m_eProgressType == OSProgressTypeConstants.Graphic && nPointWidth > 0)
            {
                nX = (int)Math.Floor((double)m_nPosition / nPointWidth) * nPointWidth;
            }

            if (m_oPointImage != null)
            {
                g.DrawImage(m_oPointImage, nX, 0, nPointWidth, nHeight);
            }
            else
            {
                g.FillRectangle(SystemBrushes.Highlight, nX, 0, nPointWidth, nHeight);
            }
            base.OnPaint(e);
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                m_oTimer.Dispose();
            }
            base.Dispose(disposing);
        }

        private int pGetPointWidth()
        {
            if (m_oPointImage != null) return m_oPointImage.Width;
            return this.ClientSize.Height * 2;
        }

        private void m_oTimer_Tick(object sender, EventArgs e)
        {
            int nStep = Math.Max(1, m_nAutoProgressSpeed * K_TIMER_INTERVAL / 1000);
            int nPointWidth = pGetPointWidth();
            int nPosition = m_nPosition + nStep * m_nDirection;

            if (m_eProgressStyle == OSProgressStyleConstants.LeftAndRight)
            {
                if (nPosition + nPointWidth >= this.ClientSize.Width)
                {
                    nPosition = Math.Max(0, this.ClientSize.Width - nPointWidth);
                    m_nDirection = -1;
                }
                else if (nPosition <= 0)
                {
                    nPosition = 0;
                    m_nDirection = 1;
                }
            }
            else if (nPosition >= this.ClientSize.Width)
            {
                // The point leaves on the right and comes in again from the left.
                nPosition = -nPointWidth;
            }
            this.Position = nPosition;
        }
    }
}
