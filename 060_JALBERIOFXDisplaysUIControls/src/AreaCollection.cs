/*
 * Keeps an ordered list of display areas and tracks which one is the client area, updating that
 * reference on every insert, replace, remove and clear that Collection<T> routes through these
 * overrides.
 */
namespace JALBERIO.FX.Displays.UI.Controls
{
    using System.Windows.Forms;

    using JALBERIO.Common.Displays;
    using JALBERIO.Common.UI.Controls;

    namespace Designer
    {
        public class AreaCollection : System.Collections.ObjectModel.Collection<DisplayArea>
        {
            private DisplayArea mClientArea;
            public DisplayArea ClientArea
            {
                get
                {
                    return this.mClientArea;
                }
            }

            protected override void InsertItem(int index, DisplayArea item)
            {
                base.InsertItem(index, item);

                // If several ClientArea items are added, the reference follows the latest one.
                if (item is ClientArea)
                    this.mClientArea = item;
            }

            protected override void RemoveItem(int index)
            {
                // Removing the tracked area sets the reference to null even if another ClientArea
                // is still in the list.
                if (base[index] == this.mClientArea)
                    this.mClientArea = null;
                base.RemoveItem(index);
            }

            protected override void ClearItems()
            {
                base.ClearItems();
                this.mClientArea = null;
            }

            protected override void SetItem(int index, DisplayArea item)
            {
                if (base[index] == this.mClientArea)
                    this.mClientArea = null;
                base.SetItem(index, item);

                if (item is ClientArea)
                    this.mClientArea = item;
            }
        }
    }
}
