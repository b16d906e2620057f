using System.Drawing;
using System.Windows.Forms;

namespace JALBERIO.FX.Displays.UI.Controls
{
    /// <summary>
    /// Blank panel laid over a control while its content is replaced.
    /// </summary>
    internal class ContentPanel : Panel
    {
        public ContentPanel()
        {
            BackColor = SystemColors.Control;
        }
    }
}
