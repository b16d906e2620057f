/*
 * Declares the contract for forms that show one point of a display application as a dialog and
 * return its result.
 */
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Points;
using System.Windows.Forms;

namespace JALBERIO.FX.Displays.UI.Controls
{
    /// <summary>
    /// Interface fo PointView forms.
    /// </summary>
    public interface IPointView
    {
        DialogResult ShowDialog(IDisplayApplication application, IPoint point);
    }
}
