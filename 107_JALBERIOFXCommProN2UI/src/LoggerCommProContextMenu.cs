/*
 * Builds a logger context menu with a save entry followed by a clear entry, each with a fixed
 * image and with text looked up by its enum member name. Clicking either entry forwards LoggerSave
 * or LoggerClear through the callback held by the base class, and nothing happens when that
 * callback is null.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using JALBERIO.FXCommProN2.UI.Properties;
using System.Resources;


namespace JALBERIO.FXCommProN2.UI
{
    internal class LoggerCommProContextMenu : CommProContextMenu
    {
        /// <summary>
        /// The member names serve only as resource keys for the two item texts; their numeric
        /// values are not used.
        /// </summary>
        private enum eDeviceCtxMenuUiOPerations
        {
            KEY_CM_LOG_SAVE,
            KEY_CM_LOG_CLEAR
        }


        public LoggerCommProContextMenu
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
            CreateLoggerContextMenu();
        }


        private void CreateLoggerContextMenu()
        {
            // The call order sets the menu order, so save appears above clear.
            AddSaveItem();
            AddClearItem();
        }


        private void AddClearItem()
        {
            string itemText = Utils.GetTextFromKey(_rsM, eDeviceCtxMenuUiOPerations.KEY_CM_LOG_CLEAR.ToString());
            ToolStripMenuItem ctxItem = new ToolStripMenuItem(itemText);
            ctxItem.Image = Resources.trash;
            ctxItem.Click += new EventHandler(ClearLogger);

            base.AddItemToContextMenu(ref ctxItem);
        }


        private void AddSaveItem()
        {
            string itemText = Utils.GetTextFromKey(_rsM, eDeviceCtxMenuUiOPerations.KEY_CM_LOG_SAVE.ToString());
            ToolStripMenuItem ctxItem = new ToolStripMenuItem(itemText);
            ctxItem.Image = Resources.save;
            ctxItem.Click += new EventHandler(SaveLogger);

            base.AddItemToContextMenu(ref ctxItem);
        }


        /// <summary>
        /// Sends LoggerClear; this class does not touch any log itself and only reports the
        /// operation.
        /// </summary>
        private void ClearLogger(object sender, EventArgs e)
        {
            if (_PerformSelectedOperation != null)
            {
                _PerformSelectedOperation(eUIOperationType.LoggerClear);
            }
        }


        private void SaveLogger(object sender, EventArgs e)
        {
            if (_PerformSelectedOperation != null)
            {
                _PerformSelectedOperation(eUIOperationType.LoggerSave);
            }
        }
    }
}
