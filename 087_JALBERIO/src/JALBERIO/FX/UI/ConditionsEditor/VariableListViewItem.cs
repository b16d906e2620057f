/*
 * List view entry showing a network item's name and image, keeping the item itself for later
 * lookup.
 */
using System.Windows.Forms;
using JALBERIO.Common.Items;

namespace JALBERIO.FX.UI.ConditionsEditor
{
    public class VariableListViewItem: ListViewItem
    {
        #region Fields
        private INetworkItem _item;
        #endregion

        /// <summary>
        /// The item is dereferenced for its name before being stored.
        /// </summary>
        public VariableListViewItem(INetworkItem item, int imgIndex)
            : base(item.Name, imgIndex)
        {
            _item = item;
        }

        #region Ptoperties
        public INetworkItem INetworkItem
        {
            get { return _item; }
        } 
        #endregion
    }
}
