using System.Windows.Forms;

namespace JALBERIO.FXCommProN2.UI
{
    /// <summary>
    /// Grid of the watch views: drawn through a back buffer, so the polling refreshes do not flicker.
    /// </summary>
    public class DoubleBufferDataGridView : DataGridView
    {
        public DoubleBufferDataGridView()
        {
            this.DoubleBuffered = true;
        }
    }
}
