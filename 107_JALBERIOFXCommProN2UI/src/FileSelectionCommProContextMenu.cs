/*
 * Adds a single reset entry to the shared context menu, with its label read from the resource key
 * KEY_CM_FILESEL_RESET and the remove image. Clicking it reports
 * eUIOperationType.ResetSelectedFileName through the callback handed to the base constructor.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using JALBERIO.FXCommProN2.UI.Properties;
using System.Resources;


namespace JALBERIO.FXCommProN2.UI
{
    internal class FileSelectionCommProContextMenu : CommProContextMenu
    {
        /// <summary>
        /// The member name is used only as the resource key for the item text.
        /// </summary>
        private enum eFileSelCtxMenuUiOPerations
        {
            KEY_CM_FILESEL_RESET
        }

        public FileSelectionCommProContextMenu
        (
            ResourceManager ResManager,
            CommProContextMenu.SelectedOperationCallBack SelectedOperation
        ) :
            base
            (
                ResManager,
                SelectedOperation
            )
        {
            _CreateFileSelectionContextMenu();
        }


        private void _CreateFileSelectionContextMenu()
        {
            AddResetItem();
        }


        private void AddResetItem()
        {
            string itemText = Utils.GetTextFromKey(_rsM, eFileSelCtxMenuUiOPerations.KEY_CM_FILESEL_RESET.ToString());
            ToolStripMenuItem ctxItem = new ToolStripMenuItem(itemText);
            ctxItem.Image = Resources.remove;
            ctxItem.Click += new EventHandler(ActionResetSelected);

            base.AddItemToContextMenu(ref ctxItem);
        }


        private void ActionResetSelected(object sender, EventArgs e)
        {
            // If no callback was supplied, the click does nothing.
            if (_PerformSelectedOperation != null)
            {
                _PerformSelectedOperation(eUIOperationType.ResetSelectedFileName);
            }
        }
    }
}
