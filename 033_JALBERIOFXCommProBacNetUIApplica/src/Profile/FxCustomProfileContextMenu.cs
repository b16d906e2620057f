/*
 * Builds the right-click menu for one custom item of a calendar or schedule group in the profile
 * tree. Construction calls CreateContextMenu, which adds a single Edit entry only when one item
 * was given. The list constructor sets no single item, so this class adds no entry for it.
 * Clicking Edit asks the profile manager to read the item's custom point, unless the P2P plugin is
 * open, in which case a localized warning is shown instead.
 */
using System;
using System.Windows.Forms;
using JALBERIO.BACnet.Core;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel.Controllers;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using JALBERIO.FXCommProBacNet.UI.Application.Watch;
using System.Collections.Generic;
using JALBERIO.FXCommProBacNet.UI.Application.ContextMenu;

namespace JALBERIO.FXCommProBacNet.UI.Application.Profile
{
    class FxCustomProfileContextMenu : CommProContextMenu
    {
        private UIProfileManager _UIProfileManager;
        private IFxCustomItem _customItem;
        private List<IFxCustomItem> _customItemsList;

        /// <summary>
        /// Enum names double as resource keys: KEY_EDIT.ToString() is the lookup string for the
        /// Edit caption.
        /// </summary>
        enum eFxCustomProfileCtxMenuOperation
        {
            KEY_EDIT

        }

        public FxCustomProfileContextMenu(UIProfileManager manager, IFxCustomItem o, LoggerCallback loggerCallBack) : base(BACnetResourcesManager.Instance(), loggerCallBack)
        {
            _UIProfileManager = manager;
            _customItem = o;
            CreateContextMenu();
        }

        /// <summary>
        /// Stores the selection but leaves _customItem null, so CreateContextMenu adds no Edit
        /// entry.
        /// </summary>
        public FxCustomProfileContextMenu(UIProfileManager manager, List<IFxCustomItem> listObjs, LoggerCallback loggerCallBack)
            : base(BACnetResourcesManager.Instance(), loggerCallBack)
        {
            _UIProfileManager = manager;
            _customItemsList = listObjs;
            CreateContextMenu();
        }

        private void CreateContextMenu()
        {
            if (_customItem != null)
            {
                _addEditItem();
            }
        }

        private void _addEditItem()
        {
            String text = Utilities.GetTextFromKey(_rsM, eFxCustomProfileCtxMenuOperation.KEY_EDIT.ToString());
            ToolStripMenuItem item = new ToolStripMenuItem(text);
            item.Image = JALBERIO.FXCommProBacNet.UI.Application.Properties.Resources.AddWatch;

            item.Enabled = true;

            if (item.Enabled)
            {
                item.Click += new EventHandler(_actionEdit);
            }

            AddItemToContextMenu(ref item);
        }

        private void _actionEdit(object sender, EventArgs e)
        {
            // Reading is blocked while the P2P plugin is open; the user gets an OK-only warning
            // and nothing is read.
            if(!_UIProfileManager.IsP2PPluginOpen)
                _UIProfileManager.ReadFxcustomPoint(_customItem);
            else
            {
                BACnetResourcesManager rsM = BACnetResourcesManager.Instance();
                MessageBox.Show(rsM.GetTextFromKey(eLocalization.KEY_WARNING_CLOSE_P2P_PLUGIN), rsM.GetTextFromKey(eLocalization.KEY_WARNING), MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }
    }
}
