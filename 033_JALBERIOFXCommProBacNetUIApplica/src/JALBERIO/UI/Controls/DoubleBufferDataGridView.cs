using System.Windows.Forms;

namespace JALBERIO.UI.Controls
{
    /// <summary>
    /// A DataGridView painted through a back buffer, so grids refreshed by polling do not flicker.
    /// </summary>
    public class DoubleBufferDataGridView : DataGridView
    {
        public DoubleBufferDataGridView()
        {
            this.DoubleBuffered = true;
        }
    }
}
