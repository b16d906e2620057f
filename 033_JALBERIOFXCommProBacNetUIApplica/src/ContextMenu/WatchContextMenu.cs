/*
 * Extends the property menu for entries in the watch list with two more items: changing polling
 * rates and removing watches. Both act on every selected object. Because the base constructor
 * calls the overridden CreateContextMenu, the items are built before _uiWatchManager is assigned.
 * This works because the manager is only read when an item is clicked.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using DevComponents.DotNetBar;
using JALBERIO.BACnet.Core;
using JALBERIO.FXCommProBacNet.UI.Application.Properties;
using JALBERIO.FXCommProBacNet.Engine.Object;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using JALBERIO.FXCommProBacNet.UI.Application.Watch;

namespace JALBERIO.FXCommProBacNet.UI.Application.ContextMenu
{
    class WatchContextMenu : PropertyContextMenu
    {
        /// <summary>
        /// Only the click handlers use this, so it is safe for it to be unset while the items are
        /// built.
        /// </summary>
        private UIWatchManager _uiWatchManager;

        public WatchContextMenu(UIWatchManager WatchManager, IObjectManager objectManager, List<ICommProObject> objects, LoggerCallback loggerCallBack)
			: base(objectManager, objects, loggerCallBack)
        {
            _objectManager = objectManager;
            _objects = objects;

            if (objects.Count > 0)
            {
                _bacnetProperty = objects[0][eBACnetPropertyIdentifier.PresentValue];
            }

            _uiWatchManager = WatchManager;
        }


        /// <summary>
        /// Item order: invalid value and relinquish (each only for a single, suitable object), then
        /// polling rates, then remove.
        /// </summary>
        protected override void CreateContextMenu()
        {
            this._addSetInvalidValue();
            this._addReleaseItem();
            this._addChangePollingRates();
            this._addRemoveItem();
        }

        protected void _addChangePollingRates()
        {
            ToolStripMenuItem cmdChangePollingRates = new ToolStripMenuItem();
            // The item is created in every case, but added to the menu only when at least one
            // object is selected.
            if (_objects.Count > 0)
            {
                cmdChangePollingRates.Text = Utilities.GetTextFromKey(_rsM, eReleasePropertyCtxMenuOperation.KEY_CHANGE_POLLING_RATES.ToString());
                cmdChangePollingRates.Enabled = true;
                cmdChangePollingRates.Image = Resources.file_temp.ToBitmap();
                cmdChangePollingRates.Click += _actionChangePollingRates;
                this.AddItemToContextMenu(ref cmdChangePollingRates);
            }

        }

        protected void _addRemoveItem()
        {
            ToolStripMenuItem cmdRemove = new ToolStripMenuItem();
            // The caption is singular for exactly one object and plural otherwise, which includes
            // an empty list. The item is always added and enabled.
            if (_objects.Count == 1)
            {
                cmdRemove.Text = Utilities.GetTextFromKey(_rsM, eLocalization.KEY_REMOVE_WATCH.ToString());
            }
            else
            {
                cmdRemove.Text = Utilities.GetTextFromKey(_rsM, eLocalization.KEY_REMOVE_WATCHES.ToString());
            }
            
            cmdRemove.Enabled = true;
            cmdRemove.Image = Resources.remove;
            cmdRemove.Click += _actionRemoveProperty;
            this.AddItemToContextMenu(ref cmdRemove);
        }

        protected void _actionRemoveProperty(object sender, EventArgs e)
        {
            // Each selected object's watch is removed through a separate call.
            foreach (ICommProObject obj in _objects)
            {
                _uiWatchManager.RemoveWatch(obj);
            }
            
        }

        private void _actionChangePollingRates(object sender, EventArgs e)
        {
            // The whole selection goes to the manager in one call.
            _uiWatchManager.SetWatchesPollingRate(_objects);
        }
    }
}
