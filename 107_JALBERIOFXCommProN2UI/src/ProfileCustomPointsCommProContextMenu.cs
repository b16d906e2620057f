/*
 * Builds the context menu for a custom point. An edit entry with the notepad image is added only
 * when the selected point is not attached, and clicking it reports CustomPointEdit through the
 * base class callback. For an attached point this class adds no items to the menu.
 */
using System;
using System.Windows.Forms;
using JALBERIO.FXCommProN2.UI.Properties;
using System.Resources;

namespace JALBERIO.FXCommProN2.UI
{
    internal class ProfileCustomPointsCommProContextMenu : CommProContextMenu
    {
        private enum eProfileCustomPointsCtxMenuUiOPerations
        {
            KEY_CM_PRO_CUSPNT_EDIT
        }


        /// <summary>
        /// Read once during construction to decide whether the edit entry exists, so it must be
        /// non-null then.
        /// </summary>
        private JALBERIO.FXCommProN2.Client.ICommProN2Point _SelectedPoint;


        public ProfileCustomPointsCommProContextMenu
        (
            ResourceManager ResManager,
            CommProContextMenu.SelectedOperationCallBack SelectedOperation,
            JALBERIO.FXCommProN2.Client.ICommProN2Point SelectedPoint
        ) :
            base
            (
                ResManager,
                SelectedOperation
            )
        {
            _SelectedPoint = SelectedPoint;
            // Runs after _SelectedPoint is set because it reads IsAttached.
            CreateProfileCustomPointsContextMenu();
        }


        private void CreateProfileCustomPointsContextMenu()
        {
            if (!_SelectedPoint.IsAttached)
            {
                AddEditCustomPointToContextMenu();
            }
        }


        private void AddPointDetailsToContextMenu()
        {
        }

        private void AddEditCustomPointToContextMenu()
        {
            string itemText = Utils.GetTextFromKey(_rsM, eProfileCustomPointsCtxMenuUiOPerations.KEY_CM_PRO_CUSPNT_EDIT.ToString());
            ToolStripMenuItem ctxItem = new ToolStripMenuItem(itemText);
            ctxItem.Image = Resources.notepad;
            ctxItem.Click += new EventHandler(ActionEditCustomPoint);

            base.AddItemToContextMenu(ref ctxItem);
        }


        private void ActionEditCustomPoint(object sender, EventArgs e)
        {
            // A null callback leaves the click without effect.
            if (_PerformSelectedOperation != null)
            {
                _PerformSelectedOperation(eUIOperationType.CustomPointEdit);
            }
        }
    }
}
