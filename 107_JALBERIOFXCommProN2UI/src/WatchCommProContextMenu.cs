/*
 * Builds context menus for the watch view in one of two forms, chosen by which constructor is
 * used: one for a selection of N2 points, one for custom watch template actions. Both constructors
 * store the template manager and then build their menu immediately. Point items take their names
 * from one enum and route clicks through ActionN2PointsHandler; template items use a second enum
 * and ActionCustomTemplateHandler. Each handler parses the clicked item's Name back to its enum
 * member and passes the matching eUIOperationType to the callback held by the base class.
 * Enablement and visibility are decided from the template manager's state while building and are
 * not updated later.
 */
using System;
using System.Collections.Generic;
using JALBERIO.FXCommProN2.Client;
using System.Windows.Forms;

namespace JALBERIO.FXCommProN2.UI
{
    /// <summary>
    /// CommPro Compact View N2 Key Point Context Menu
    /// </summary>
    class WatchCommProContextMenu : CommProContextMenu
    {
        /// <summary>
        /// Names for point menu items. Each member name serves as the item's Name and as the
        /// resource key for its text, and ActionN2PointsHandler parses it back.
        /// </summary>
        private enum eWatchCtxMenuN2PointsUIOPerations : int
        {
            KEY_CM_WATCH_PNT_READ,
            KEY_CM_WATCH_PNT_WRITE,
            KEY_CM_WATCH_PNT_OVERRIDE,
            KEY_CM_WATCH_PNT_RELEASE,
            KEY_CM_WATCH_REMPOINT,
            KEY_CM_WATCH_CHANGEPOLLRATE,
            KEY_CM_WATCH_DETAILS
        }
        /// <summary>
        /// Names for template menu items, handled by ActionCustomTemplateHandler. Keeping them in
        /// their own enum means each handler parses only names from its own menu.
        /// </summary>
        private enum eWatchCtxMenuCustomTemplateUIOPerations : int
        {
            KEY_LOAD_WATCH_TEMPLATE,
            KEY_SAVE_WATCH_TEMPLATE,
            KEY_CLEAR_WATCH_TEMPLATE,
            KEY_REMOVE_DEVICE,
            KEY_EXPORT_DEVICE_WATCH_DATA
        }

        /// <summary>
        /// Set only by the template-menu constructor. The Remove Device and Export items read it
        /// when deciding whether to be enabled.
        /// </summary>
        private bool _devsSelected;
        /// <summary>
        /// Set only by the point-selection constructor. The first point in the list serves as the
        /// reference for the whole selection, so the list is expected to hold at least one point.
        /// </summary>
        private List<ICommProN2Point> _selPoints;
        private IUIWatchTemplateManager _uiWatchTemplateMngr;

        /// <summary>
        /// Constructor for a point selection. canEdit decides whether any point operation items can
        /// appear.
        /// </summary>
        public WatchCommProContextMenu(System.Resources.ResourceManager ResManager, SelectedOperationCallBack SelectedOperation, IUIWatchTemplateManager wtm, 
            List<ICommProN2Point> SelPoints, bool canEdit)
            : base(ResManager, SelectedOperation)
        {
            _selPoints = SelPoints;
            _uiWatchTemplateMngr = wtm;
            CreateWatchContextMenu(canEdit);
        }

        /// <summary>
        /// Constructor for the template menu. devsSelected feeds the enablement of the Remove
        /// Device and Export items.
        /// </summary>
        public WatchCommProContextMenu(System.Resources.ResourceManager ResManager, SelectedOperationCallBack SelectedOperation, IUIWatchTemplateManager wtm, bool devsSelected)
            : base(ResManager, SelectedOperation)
        {
            _devsSelected = devsSelected;
            _uiWatchTemplateMngr = wtm;
            CreateCustomTemplateContextMenu();
        }

        /// <summary>
        /// Creates the Context Menu for N2 points of the Watch View
        /// </summary>
        private void CreateWatchContextMenu(bool canEdit)
        {
            bool isWatchCustomTemplate;
            bool sameProps = true;
            // When a template is selected, the watch-list items are left out, and so is the
            // separator after the point operations.
            isWatchCustomTemplate = _uiWatchTemplateMngr.IsSelectedWatch;

            // Point operations are offered only if every selected point has the same Permanence
            // and Type as the first; one mismatch ends the scan. For example, two points of equal
            // Type but different Permanence give sameProps false, so only the watch-list items can
            // appear. The first point is compared with itself, which always matches.
            foreach (ICommProN2Point cp in _selPoints)
            {
                if (_selPoints[0].Permanence != cp.Permanence || !_selPoints[0].Type.Equals(cp.Type))
                {
                    sameProps = false;
                    break;
                }
            }
            // Show operations
            if (sameProps)
            {
                if(canEdit)
                {
                    // The first point's supported operations stand for the whole selection.
                    foreach (eKeyPointOperation op in _selPoints[0].SupportedOperations)
                    {
                        switch (op)
                        {
                            case eKeyPointOperation.KEY_POINT_READ:
                                AddReadItemToContextMenu();
                                break;
                            case eKeyPointOperation.KEY_POINT_WRITE:
                                // Write, override and release here require only that the first
                                // point is not attached.
                                if (!_selPoints[0].IsAttached)
                                    AddWriteItemToContextMenu();
                                break;
                            case eKeyPointOperation.KEY_POINT_OVERRIDE:
                                if (!_selPoints[0].IsAttached)
                                    AddOverrideItemToContextMenu();
                                break;
                            case eKeyPointOperation.KEY_POINT_RELEASE:
                                if (!_selPoints[0].IsAttached)
                                    AddReleaseItemToContextMenu();
                                break;
                        }
                    }
                    // A separator is added only when operations exist and the watch-list items are
                    // about to follow. With a template selected nothing follows, so no separator
                    // is added.
                    if ((_selPoints[0].SupportedOperations.Count > 0) && (!isWatchCustomTemplate))
                        AddSeparatorToContextMenu();
                }
            }
            // Show Watch and Configuration operations
            if (!isWatchCustomTemplate)
            {
                // The remove-point and poll-rate items appear only when no template is selected,
                // and they are split by a separator.
                AddRemovePointFromListToContextMenu();
                AddSeparatorToContextMenu();
                AddChangePollToContextMenu();
            }
        }
        /// <summary>
        /// Creates the items of the Context Menu for Custom Templates (group and watch)
        /// </summary>
        private void CreateCustomTemplateContextMenu()
        {
            // Items go in this order: load, optional save, separator, remove device, clear,
            // separator, export. Items that cannot act are added disabled rather than left out,
            // except save, which is omitted.
            AddLoadWatchTemplateToContextMenu();
            // Save is added only when the manager reports that the template can be saved.
            if (_uiWatchTemplateMngr.TemplateCanBeSaved)
                AddSaveWatchTemplateToContextMenu();
            AddSeparatorToContextMenu();
            AddRemoveDeviceFromTemplateToContextMenu();
            AddClearWatchTemplateToContextMenu();
            AddSeparatorToContextMenu();
            AddExportDeviceWatchDataToContextMenu();
        }

        /// <summary>
        /// Addss the read item to the Context menu
        /// </summary>
        private void AddReadItemToContextMenu()
        {
            ToolStripMenuItem readMenuItem = new ToolStripMenuItem();
            readMenuItem.Name = eWatchCtxMenuN2PointsUIOPerations.KEY_CM_WATCH_PNT_READ.ToString();
            readMenuItem.Text = Utils.GetTextFromKey(_rsM, eWatchCtxMenuN2PointsUIOPerations.KEY_CM_WATCH_PNT_READ.ToString());
            readMenuItem.Image = global::JALBERIO.FXCommProN2.UI.Properties.Resources.left;

            // Every point item shares ActionN2PointsHandler, which tells the items apart by Name.
            readMenuItem.Click += new EventHandler(ActionN2PointsHandler);

            AddItemToContextMenu(ref readMenuItem);
        }
        /// <summary>
        /// Addss the write item to the Context menu
        /// </summary>
        private void AddWriteItemToContextMenu()
        {
            ToolStripMenuItem writeMenuItem = new ToolStripMenuItem();
            writeMenuItem.Name = eWatchCtxMenuN2PointsUIOPerations.KEY_CM_WATCH_PNT_WRITE.ToString();
            writeMenuItem.Text = Utils.GetTextFromKey(_rsM, eWatchCtxMenuN2PointsUIOPerations.KEY_CM_WATCH_PNT_WRITE.ToString());
            writeMenuItem.Image = global::JALBERIO.FXCommProN2.UI.Properties.Resources.right1;
            writeMenuItem.Click += new EventHandler(ActionN2PointsHandler);

            AddItemToContextMenu(ref writeMenuItem);
        }
        /// <summary>
        /// Addss the override item to the Context menu
        /// </summary>
        private void AddOverrideItemToContextMenu()
        {
            ToolStripMenuItem overrideMenuItem = new ToolStripMenuItem();
            overrideMenuItem.Name = eWatchCtxMenuN2PointsUIOPerations.KEY_CM_WATCH_PNT_OVERRIDE.ToString();
            overrideMenuItem.Text = Utils.GetTextFromKey(_rsM, eWatchCtxMenuN2PointsUIOPerations.KEY_CM_WATCH_PNT_OVERRIDE.ToString());
            overrideMenuItem.Image = global::JALBERIO.FXCommProN2.UI.Properties.Resources.right;
            overrideMenuItem.Click += new EventHandler(ActionN2PointsHandler);

            AddItemToContextMenu(ref overrideMenuItem);
        }
        /// <summary>
        /// Addss the release item to the Context menu
        /// </summary>
        private void AddReleaseItemToContextMenu()
        {
            // Release is offered only when the first selected point is overridden.
            if (_selPoints[0].IsOverridden)
            {
                ToolStripMenuItem releaseMenuItem = new ToolStripMenuItem();
                releaseMenuItem.Name = eWatchCtxMenuN2PointsUIOPerations.KEY_CM_WATCH_PNT_RELEASE.ToString();
                releaseMenuItem.Text = Utils.GetTextFromKey(_rsM, eWatchCtxMenuN2PointsUIOPerations.KEY_CM_WATCH_PNT_RELEASE.ToString());
                releaseMenuItem.Image = global::JALBERIO.FXCommProN2.UI.Properties.Resources.undo;
                releaseMenuItem.Click += new EventHandler(ActionN2PointsHandler);
                AddItemToContextMenu(ref releaseMenuItem);
            }
        }
        /// <summary>
        /// Adds Remove Point From List item to the Context menu for watch list
        /// </summary>
        private void AddRemovePointFromListToContextMenu()
        {
            ToolStripMenuItem watchPointMenuITem = new ToolStripMenuItem();
            watchPointMenuITem.Name = eWatchCtxMenuN2PointsUIOPerations.KEY_CM_WATCH_REMPOINT.ToString();
            watchPointMenuITem.Text = Utils.GetTextFromKey(_rsM, eWatchCtxMenuN2PointsUIOPerations.KEY_CM_WATCH_REMPOINT.ToString());
            watchPointMenuITem.Image = global::JALBERIO.FXCommProN2.UI.Properties.Resources.remove;
            watchPointMenuITem.Click += new EventHandler(ActionN2PointsHandler);
            AddItemToContextMenu(ref watchPointMenuITem);
        }

        /// <summary>
        /// Addss Pooling rate item to the Context menu for watch list
        /// </summary>
        private void AddChangePollToContextMenu()
        {
            ToolStripMenuItem watchPointMenuITem = new ToolStripMenuItem();
            watchPointMenuITem.Name = eWatchCtxMenuN2PointsUIOPerations.KEY_CM_WATCH_CHANGEPOLLRATE.ToString();
            watchPointMenuITem.Text = Utils.GetTextFromKey(_rsM, eWatchCtxMenuN2PointsUIOPerations.KEY_CM_WATCH_CHANGEPOLLRATE.ToString());
            watchPointMenuITem.Image = global::JALBERIO.FXCommProN2.UI.Properties.Resources.file_temp;
            watchPointMenuITem.Click += new EventHandler(ActionN2PointsHandler);
            AddItemToContextMenu(ref watchPointMenuITem);
        }

        /// <summary>
        /// Adds Point Details option to Context menu for watch list
        /// </summary>
        private void AddPointDetailsToContextMenu()
        {
            ToolStripMenuItem watchPointMenuITem = new ToolStripMenuItem();
            watchPointMenuITem.Name = eWatchCtxMenuN2PointsUIOPerations.KEY_CM_WATCH_DETAILS.ToString();
            watchPointMenuITem.Text = Utils.GetTextFromKey(_rsM, eWatchCtxMenuN2PointsUIOPerations.KEY_CM_WATCH_DETAILS.ToString());
            watchPointMenuITem.Image = global::JALBERIO.FXCommProN2.UI.Properties.Resources.notepad;
            watchPointMenuITem.Click += new EventHandler(ActionN2PointsHandler);

            AddItemToContextMenu(ref watchPointMenuITem);
        }

        /// <summary>
        /// Adds the Load Watch Template option to context menu
        /// </summary>
        private void AddLoadWatchTemplateToContextMenu()
        {
            bool enable = false;
            // Load is enabled when no template exists or the existing one is not modifiable. It
            // stays disabled only when a modifiable template exists, because the condition reduces
            // to !ExistTemplate || !IsTemplateModifiable.
            if ((!_uiWatchTemplateMngr.ExistTemplate) || (_uiWatchTemplateMngr.ExistTemplate && !_uiWatchTemplateMngr.IsTemplateModifiable))
            {
                enable = true;
            }

            ToolStripMenuItem watchL = new ToolStripMenuItem();
            watchL.Name = eWatchCtxMenuCustomTemplateUIOPerations.KEY_LOAD_WATCH_TEMPLATE.ToString();
            watchL.Text = Utils.GetTextFromKey(_rsM, eWatchCtxMenuCustomTemplateUIOPerations.KEY_LOAD_WATCH_TEMPLATE.ToString());
            watchL.Image = global::JALBERIO.FXCommProN2.UI.Properties.Resources.Load;
            watchL.Enabled = enable;
            // Template items share ActionCustomTemplateHandler. A disabled ToolStripMenuItem
            // raises no Click, so the handler only sees enabled items.
            watchL.Click += new EventHandler(ActionCustomTemplateHandler);

            AddItemToContextMenu(ref watchL);
        }
        /// <summary>
        /// Adds the Save Watch Template option to context menu
        /// </summary>
        private void AddSaveWatchTemplateToContextMenu()
        {
            ToolStripMenuItem watchS = new ToolStripMenuItem();
            watchS.Name = eWatchCtxMenuCustomTemplateUIOPerations.KEY_SAVE_WATCH_TEMPLATE.ToString();
            watchS.Text = Utils.GetTextFromKey(_rsM, eWatchCtxMenuCustomTemplateUIOPerations.KEY_SAVE_WATCH_TEMPLATE.ToString());
            watchS.Image = global::JALBERIO.FXCommProN2.UI.Properties.Resources.save;
            watchS.Click += new EventHandler(ActionCustomTemplateHandler);

            AddItemToContextMenu(ref watchS);
        }
        /// <summary>
        /// Adds the Clear Watch Template option to context menu
        /// </summary>
        private void AddClearWatchTemplateToContextMenu()
        {
            bool enable = false;
            // Clear is enabled only when a template exists.
            if (_uiWatchTemplateMngr.ExistTemplate)
            {
                enable = true;
            }

            ToolStripMenuItem watchC = new ToolStripMenuItem();
            watchC.Name = eWatchCtxMenuCustomTemplateUIOPerations.KEY_CLEAR_WATCH_TEMPLATE.ToString();
            watchC.Text = Utils.GetTextFromKey(_rsM, eWatchCtxMenuCustomTemplateUIOPerations.KEY_CLEAR_WATCH_TEMPLATE.ToString());
            watchC.Image = global::JALBERIO.FXCommProN2.UI.Properties.Resources.trash;
            watchC.Enabled = enable;
            watchC.Click += new EventHandler(ActionCustomTemplateHandler);

            AddItemToContextMenu(ref watchC);
        }
        /// <summary>
        /// Adds the Remove Device option to context menu
        /// </summary>
        private void AddRemoveDeviceFromTemplateToContextMenu()
        {
            bool enable = false;
            // Remove Device needs an existing, non-modifiable template and selected devices. With
            // devsSelected false it stays disabled whatever the template state.
            if ((_uiWatchTemplateMngr.ExistTemplate) && !_uiWatchTemplateMngr.IsTemplateModifiable && _devsSelected)
            {
                enable = true;
            }

            ToolStripMenuItem watchC = new ToolStripMenuItem();
            watchC.Name = eWatchCtxMenuCustomTemplateUIOPerations.KEY_REMOVE_DEVICE.ToString();
            watchC.Text = Utils.GetTextFromKey(_rsM, eWatchCtxMenuCustomTemplateUIOPerations.KEY_REMOVE_DEVICE.ToString());
            watchC.Image = global::JALBERIO.FXCommProN2.UI.Properties.Resources.remove;
            watchC.Enabled = enable;
            watchC.Click += new EventHandler(ActionCustomTemplateHandler);

            AddItemToContextMenu(ref watchC);
        }

        /// <summary>
        /// Adds the Export device item to Context menu for watch list
        /// </summary>
        private void AddExportDeviceWatchDataToContextMenu()
        {
            bool enable = false;
            // Same enabling condition as Remove Device.
            if ((_uiWatchTemplateMngr.ExistTemplate) && !_uiWatchTemplateMngr.IsTemplateModifiable && _devsSelected)
            {
                enable = true;
            }

            ToolStripMenuItem exportDevice = new ToolStripMenuItem();
            exportDevice.Name = eWatchCtxMenuCustomTemplateUIOPerations.KEY_EXPORT_DEVICE_WATCH_DATA.ToString();
            exportDevice.Text = Utils.GetTextFromKey(_rsM, eWatchCtxMenuCustomTemplateUIOPerations.KEY_EXPORT_DEVICE_WATCH_DATA.ToString());
            // This resource is converted with ToBitmap before being used as the image, while the
            // other items assign their resource images directly.
            exportDevice.Image = global::JALBERIO.FXCommProN2.UI.Properties.Resources.ExcelExport.ToBitmap();
            exportDevice.Enabled = enable;
            exportDevice.Click += new EventHandler(ActionCustomTemplateHandler);
            AddItemToContextMenu(ref exportDevice);
        }
        /// <summary>
        /// Perfoms the context menu actions
        /// </summary>
        /// <param name="sender">param1</param>
        /// <param name="e">param2</param>
        private void ActionN2PointsHandler(object sender, EventArgs e)
        {
            ToolStripMenuItem selectedMenuItem = null;
            // When no callback is set, clicks are ignored.
            if (_PerformSelectedOperation != null)
            {
                selectedMenuItem = sender as ToolStripMenuItem;

                // Parses the clicked item's Name back to the point enum. The Add methods set every
                // Name from this enum, so each name parses.
                switch ((eWatchCtxMenuN2PointsUIOPerations)Enum.Parse(typeof(eWatchCtxMenuN2PointsUIOPerations), selectedMenuItem.Name))
                {
                    case eWatchCtxMenuN2PointsUIOPerations.KEY_CM_WATCH_PNT_READ:
                        _PerformSelectedOperation(eUIOperationType.PointRead);
                        break;
                    case eWatchCtxMenuN2PointsUIOPerations.KEY_CM_WATCH_PNT_WRITE:
                        _PerformSelectedOperation(eUIOperationType.PointWrite);
                        break;
                    case eWatchCtxMenuN2PointsUIOPerations.KEY_CM_WATCH_PNT_OVERRIDE:
                        _PerformSelectedOperation(eUIOperationType.PointOverride);
                        break;
                    case eWatchCtxMenuN2PointsUIOPerations.KEY_CM_WATCH_PNT_RELEASE:
                        _PerformSelectedOperation(eUIOperationType.PointRelease);
                        break;
                    case eWatchCtxMenuN2PointsUIOPerations.KEY_CM_WATCH_REMPOINT:
                        // Removing a point from the watch list raises the same WatchRemove
                        // operation as the profile menu's remove-from-polling item.
                        _PerformSelectedOperation(eUIOperationType.WatchRemove);
                        break;
                    case eWatchCtxMenuN2PointsUIOPerations.KEY_CM_WATCH_CHANGEPOLLRATE:
                        // The poll-rate item passes no rate of its own; the callback receives only
                        // the operation type.
                        _PerformSelectedOperation(eUIOperationType.WatchChangePointPoll);
                        break;
                    case eWatchCtxMenuN2PointsUIOPerations.KEY_CM_WATCH_DETAILS:
                        _PerformSelectedOperation(eUIOperationType.ShowDetailsView);
                        break;
                }
            }
        }
        /// <summary>
        /// Actions of custom templates
        /// </summary>
        /// <param name="sender">param1</param>
        /// <param name="e">param2</param>
        private void ActionCustomTemplateHandler(object sender, EventArgs e)
        {
            ToolStripMenuItem selectedMenuItem = null;
            if (_PerformSelectedOperation != null)
            {
                // The sender is the clicked menu item; its Name identifies the template action.
                selectedMenuItem = sender as ToolStripMenuItem;

                // Parses the Name back to the template enum, matching the Names set by the
                // template Add methods.
                switch ((eWatchCtxMenuCustomTemplateUIOPerations)Enum.Parse(typeof(eWatchCtxMenuCustomTemplateUIOPerations), selectedMenuItem.Name))
                {
                    case eWatchCtxMenuCustomTemplateUIOPerations.KEY_LOAD_WATCH_TEMPLATE:
                        _PerformSelectedOperation(eUIOperationType.LoadWatchTemplate);
                        break;
                    case eWatchCtxMenuCustomTemplateUIOPerations.KEY_SAVE_WATCH_TEMPLATE:
                        _PerformSelectedOperation(eUIOperationType.SaveWatchTemplate);
                        break;
                    case eWatchCtxMenuCustomTemplateUIOPerations.KEY_CLEAR_WATCH_TEMPLATE:
                        _PerformSelectedOperation(eUIOperationType.ClearWatchTemplate);
                        break;
                    case eWatchCtxMenuCustomTemplateUIOPerations.KEY_REMOVE_DEVICE:
                        // Raised only from an enabled Remove Device item, that is, with an
                        // existing non-modifiable template and selected devices.
                        _PerformSelectedOperation(eUIOperationType.RemoveWatchedDevice);
                        break;
                    case eWatchCtxMenuCustomTemplateUIOPerations.KEY_EXPORT_DEVICE_WATCH_DATA:
                        // Like Remove Device, export is reachable only under the same enabling
                        // condition.
                        _PerformSelectedOperation(eUIOperationType.ExportDeviceWatchData);
                        break;
                }
            }
        }
    } // class WatchCommProContextMenu
} // namespace
