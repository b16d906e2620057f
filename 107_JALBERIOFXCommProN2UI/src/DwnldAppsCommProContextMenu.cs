/*
 * Builds a context menu strip that has one entry for each eDwnldAppsCtxMenuItem value from 0 to
 * the member count minus one, and reports clicks through a callback. Each member's name is both
 * the resource key for the item's text and the item's Name. The click handler parses that Name
 * back into the enum value, wraps it in DwnldAppsEventArgs and passes it to the callback. Only the
 * trash and remove images are assigned, so items for other members have no image.
 */
using System;
using JALBERIO.FXCommProN2.UI.Properties;
using System.Drawing;
using System.Windows.Forms;
using System.Resources;

namespace JALBERIO.FXCommProN2.UI
{
    /// <summary>
    /// Carries the clicked menu member to the callback; the value is fixed at construction and
    /// cannot be changed.
    /// </summary>
    internal class DwnldAppsEventArgs : EventArgs
    {
        private eDwnldAppsCtxMenuItem _itemIndx;


        internal DwnldAppsEventArgs(eDwnldAppsCtxMenuItem itemIndx)
        {
            _itemIndx = itemIndx;
        }


        internal eDwnldAppsCtxMenuItem ItemIndex
        {
            get { return _itemIndx; }
        }
    }

    internal class DownloadApplicationsContextMenu : ContextMenuStrip
    {
        private DwnldAppsItemClickCallBack _dwnldAppsItemClickCallBack;


        //KEY local reference to ResourceManager object.
        private ResourceManager _rm;




        public DownloadApplicationsContextMenu
        (
            ResourceManager ResManager,
            DwnldAppsItemClickCallBack itemCallBack
        )
        {
            _rm = ResManager;            
            _dwnldAppsItemClickCallBack = itemCallBack;
            _createDownloadApplicationsContextMenu();
        }

        private void tsItem_Click(object sender, EventArgs e)
        {
            eDwnldAppsCtxMenuItem eDwnldAppsCxtMenuItem;
            ToolStripMenuItem tsItem = sender as ToolStripMenuItem;
            // Name holds the enum member name given when the item was created, so parsing recovers
            // the member; a Name that is not a member name would make Enum.Parse throw.
            eDwnldAppsCxtMenuItem = (eDwnldAppsCtxMenuItem)Enum.Parse(typeof(eDwnldAppsCtxMenuItem), tsItem.Name);


            if (_dwnldAppsItemClickCallBack != null)
            {
                _dwnldAppsItemClickCallBack.Invoke(this, new DwnldAppsEventArgs(eDwnldAppsCxtMenuItem));
            }
        }


        private void _createDownloadApplicationsContextMenu()
        {
            string itemKeyText = string.Empty;
            string itemText = string.Empty;
            ToolStripMenuItem ctxItem = null;

            // The counter is used as the enum's underlying value, so the members must be numbered
            // 0 to count-1; with three members, for example, the values 0, 1 and 2 are each passed
            // to GetName.
            for (int item = 0; item < Enum.GetValues(typeof(eDwnldAppsCtxMenuItem)).Length; item++)
            {
                itemKeyText = Enum.GetName(typeof(eDwnldAppsCtxMenuItem), item).ToString();
                itemText = Utils.GetTextFromKey(_rm, itemKeyText);

                ctxItem = new ToolStripMenuItem(itemText, _getImageForItem((eDwnldAppsCtxMenuItem)item), new System.EventHandler(tsItem_Click), itemKeyText);
                ctxItem.Enabled = true;
                this.Items.Add(ctxItem);
            }
        }


        private Image _getImageForItem(eDwnldAppsCtxMenuItem item)
        {
            Image retImg = null;

            switch (item)
            {
                case eDwnldAppsCtxMenuItem.KEY_CLEAR_APP_FILE:
                    retImg = Resources.trash;
                    break;

                case eDwnldAppsCtxMenuItem.KEY_REMOVE_SELECTED_DEVICE:
                    retImg = Resources.remove;
                    break;

                default:
                    break;
            }

            return retImg;
        }
    }
}
