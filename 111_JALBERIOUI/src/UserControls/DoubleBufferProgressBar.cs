using System.Windows.Forms;

namespace JALBERIO.UI.UserControls
{
    /// <summary>
    /// NeverEndProgressBar painted through a back buffer, so the running point does not flicker.
    /// </summary>
    public class DoubleBufferProgressBar : NeverEndProgressBar
    {
        public DoubleBufferProgressBar()
        {
            this.SetStyle(ControlStyles.OptimizedDoubleBuffer | ControlStyles.AllPaintingInWmPaint, true);
        }
    }
}
