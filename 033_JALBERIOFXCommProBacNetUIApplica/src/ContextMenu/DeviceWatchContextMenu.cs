/*
 * Builds a context menu of device-template and device-watch commands on top of the property menu
 * base. Which items appear, and which are enabled, depends on two flags read from the watch
 * manager when the menu is built: DefiningDeviceTemplate and DeviceTemplateActive. It also depends
 * on whether any controllers were supplied. Every click handler forwards straight to one watch
 * manager method, so the menu keeps no state beyond the manager and the controller list. The items
 * are built in this class's own constructor, after the manager is stored, not by the base
 * constructor.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using JALBERIO.BACnet.Core;
using JALBERIO.FXCommProBacNet.UI.Application.Properties;
using JALBERIO.FXCommProBacNet.Engine.Object;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using JALBERIO.FXCommProBacNet.UI.Application.Watch;

namespace JALBERIO.FXCommProBacNet.UI.Application.ContextMenu
{
    class DeviceWatchContextMenu : PropertyContextMenu
    {
        /// <summary>
        /// Controllers that the remove action acts on. When this is null or empty, the remove and
        /// export items are shown disabled even while a template is active.
        /// </summary>
        private List<IController> _controllers;
        /// <summary>
        /// Read for its template flags while the items are built, and called by every click
        /// handler. It is null while the base constructor runs.
        /// </summary>
        private UIWatchManager _uiWatchManager;

        /// <summary>
        /// The member names, through ToString, are the resource keys for the item captions, so
        /// renaming a member changes which text is looked up. The numeric values are not used here.
        /// </summary>
        protected enum eDeviceCtxMenuOperation
        {
            KEY_DEVICE_TEMPLATE_LOAD = 0,
            KEY_DEVICE_TEMPLATE_SAVE = 1,
            KEY_DEVICE_TEMPLATE_CLEAR = 2,

            KEY_DEVICE_WATCH_REMOVE = 3,
            KEY_DEVICE_WATCH_EXPORT = 4

        }

        /// <summary>
        /// The base constructor already calls CreateContextMenu, which this class overrides to do
        /// nothing. The items are added only by the last call here, once _uiWatchManager and
        /// _controllers are set. With an empty list, _bacnetProperty keeps whatever the base
        /// assigned.
        /// </summary>
        public DeviceWatchContextMenu(UIWatchManager WatchManager, IObjectManager objectManager, List<ICommProObject> objects, List<IController> controllers, LoggerCallback loggerCallBack)
            : base(objectManager, objects, loggerCallBack)
        {
            _objectManager = objectManager;
            _objects = objects;

            if (objects.Count > 0)
            {
                _bacnetProperty = objects[0][eBACnetPropertyIdentifier.PresentValue];
            }

            _uiWatchManager = WatchManager;
            _controllers = controllers;

            CreateContextMenuItems();
        }

        /// <summary>
        /// Final layout: Load, Save (only while defining a template), separator, Remove, Clear,
        /// separator, Export.
        /// </summary>
        protected void CreateContextMenuItems()
        {
            this._addLoadTemplateItem();
            this._addSaveTemplateItem();
            AddSeparatorToContextMenu();
            this._addRemoveDeviceItem();
            this._addClearTemplateItem();
            AddSeparatorToContextMenu();
            this._addExportDeviceItem();
        }

        /// <summary>
        /// Left empty on purpose. The base constructor calls this virtual method before
        /// _uiWatchManager is assigned, so building the items here would read a null manager; it
        /// also keeps the property-level items out of this menu.
        /// </summary>
        protected override void CreateContextMenu()
        {
        }

        protected void _addLoadTemplateItem()
        {
            // Load is shown greyed out, not hidden, while a template is being defined.
            Boolean enable = !_uiWatchManager.DefiningDeviceTemplate;
            String Key = Utilities.GetTextFromKey(_rsM, eDeviceCtxMenuOperation.KEY_DEVICE_TEMPLATE_LOAD.ToString());
            ToolStripMenuItem cmdDeviceLoadTemplate = new ToolStripMenuItem(Key);
            cmdDeviceLoadTemplate.Enabled = enable;
            cmdDeviceLoadTemplate.Image = Resources.Load;
            // The Click handler is attached only to an enabled item, so a disabled entry has no
            // handler at all.
            if (cmdDeviceLoadTemplate.Enabled)
            {
                cmdDeviceLoadTemplate.Click += this._actionLoadTemplate;
            }

            this.AddItemToContextMenu(ref cmdDeviceLoadTemplate);
        }

        protected void _addSaveTemplateItem()
        {
            Boolean enable = _uiWatchManager.DefiningDeviceTemplate;

            // Unlike Load, Save is left out of the menu completely unless a template is being
            // defined. Because Load is disabled in that same state, at most one of Load and Save
            // is ever usable.
            if (!enable) return;

            String Key = Utilities.GetTextFromKey(_rsM, eDeviceCtxMenuOperation.KEY_DEVICE_TEMPLATE_SAVE.ToString());
            ToolStripMenuItem cmdDeviceSaveTemplate = new ToolStripMenuItem(Key);
            cmdDeviceSaveTemplate.Enabled = enable;
            cmdDeviceSaveTemplate.Image = Resources.save;
            if (cmdDeviceSaveTemplate.Enabled)
            {
                cmdDeviceSaveTemplate.Click += this._actionSaveTemplate;
            }

            this.AddItemToContextMenu(ref cmdDeviceSaveTemplate);
        }

        protected void _addClearTemplateItem()
        {
            // Clear is usable in either state: a template that is already active, or one still
            // being defined.
            Boolean enable = (_uiWatchManager.DeviceTemplateActive || _uiWatchManager.DefiningDeviceTemplate);
            String Key = Utilities.GetTextFromKey(_rsM, eDeviceCtxMenuOperation.KEY_DEVICE_TEMPLATE_CLEAR.ToString());
            ToolStripMenuItem cmdDeviceClearTemplate = new ToolStripMenuItem(Key);
            cmdDeviceClearTemplate.Enabled = enable;
            cmdDeviceClearTemplate.Image = Resources.trash;
            if (cmdDeviceClearTemplate.Enabled)
            {
                cmdDeviceClearTemplate.Click += this._actionClearTemplate;
            }

            this.AddItemToContextMenu(ref cmdDeviceClearTemplate);
        }

        protected void _addRemoveDeviceItem()
        {
            // Remove needs an active template and at least one controller. For example, with a
            // template active and an empty list, the item is added but greyed out.
            Boolean enable = _uiWatchManager.DeviceTemplateActive;

            if (enable)
            {
                if (_controllers == null || _controllers.Count <= 0)
                {
                    enable = false;
                }
            }

            String Key = Utilities.GetTextFromKey(_rsM, eDeviceCtxMenuOperation.KEY_DEVICE_WATCH_REMOVE.ToString());
            ToolStripMenuItem cmdDeviceRemove = new ToolStripMenuItem(Key);
            cmdDeviceRemove.Enabled = enable;
            cmdDeviceRemove.Image = Resources.remove;
            if (cmdDeviceRemove.Enabled)
            {
                cmdDeviceRemove.Click += this._actionRemoveDevice;
            }

            this.AddItemToContextMenu(ref cmdDeviceRemove);
        }

        protected void _addExportDeviceItem()
        {
            // Same rule as Remove: an active template plus at least one controller.
            Boolean enable = _uiWatchManager.DeviceTemplateActive;

            if (enable)
            {
                if (_controllers == null || _controllers.Count <= 0)
                {
                    enable = false;
                }
            }

            String Key = Utilities.GetTextFromKey(_rsM, eDeviceCtxMenuOperation.KEY_DEVICE_WATCH_EXPORT.ToString());
            ToolStripMenuItem cmdDeviceExport = new ToolStripMenuItem(Key);
            cmdDeviceExport.Enabled = enable;
            cmdDeviceExport.Image = Resources.ExcelExport.ToBitmap();
            if (cmdDeviceExport.Enabled)
            {
                cmdDeviceExport.Click += this._actionExportDevice;
            }

            this.AddItemToContextMenu(ref cmdDeviceExport);
        }

        private void _actionLoadTemplate(object sender, EventArgs e)
        {
            _uiWatchManager.LoadDeviceTemplate();
        }

        private void _actionSaveTemplate(object sender, EventArgs e)
        {
            _uiWatchManager.SaveDeviceTemplate();
        }

        private void _actionClearTemplate(object sender, EventArgs e)
        {
            _uiWatchManager.RemoveDeviceTemplate();
        }

        /// <summary>
        /// Each controller in the list is removed through a separate manager call. A null list does
        /// nothing, although the item is never enabled in that case anyway.
        /// </summary>
        protected void _actionRemoveDevice(object sender, EventArgs e)
        {
            if (_controllers != null)
            {
                foreach (IController controller in _controllers)
                {
                    _uiWatchManager.RemoveDevice(controller);
                }
            }
        }

        private void _actionExportDevice(object sender, EventArgs e)
        {
                _uiWatchManager.ExportDeviceWatch();
        }
    }
}
