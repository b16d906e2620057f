using System.Collections.ObjectModel;
using System.Drawing;

namespace JALBERIO.FX.Displays.UI.Controls.Designer
{
    public class UIElementCollection : Collection<UIElement>
    {
        public void AddUnique(UIElement element)
        {
            if (!Contains(element))
                Add(element);
        }

        /// <summary>
        /// The union of the areas; empty when the collection is.
        /// </summary>
        public Rectangle GetSelectionRectangle()
        {
            Rectangle area = Rectangle.Empty;
            foreach (UIElement element in this)
                area = area.IsEmpty ? element.Area : Rectangle.Union(area, element.Area);
            return area;
        }

        /// <summary>
        /// The top-left cell of the selection.
        /// </summary>
        public Point GetSelectionOrigin()
        {
            return GetSelectionRectangle().Location;
        }
    }
}
