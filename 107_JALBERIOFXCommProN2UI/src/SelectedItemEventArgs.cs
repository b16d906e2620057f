/*
 * Event data holding a list of selected items; the list is kept by reference, so the sender and
 * handlers see the same instance.
 */
using System.Collections.Generic;
using JALBERIO.FXCommProN2.Client;

namespace JALBERIO.FXCommProN2.UI
{
    public class SelectedItemEventArgs
    {
        private List<ICommProN2Item> _items;
        public SelectedItemEventArgs(List<ICommProN2Item> items)
        {
            _items = items;
        }

        public List<ICommProN2Item> Items
        {
            get
            {
                return _items;
            }
        }

    }
}
