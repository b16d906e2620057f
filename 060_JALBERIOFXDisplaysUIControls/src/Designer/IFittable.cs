using System.Drawing;

namespace JALBERIO.FX.Displays.UI.Controls.Designer
{
    /// <summary>
    /// Implemented by elements that can be fitted in a given area.
    /// </summary>
    interface IFittable
    {
        /// <summary>
        /// Fits the element in the given client area.
        /// </summary>
        /// <param name="clientArea">The area to fit in.</param>
        void Fit(Rectangle clientArea);
    }
}
