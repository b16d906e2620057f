/*
 * Builds the WinForms context menu for one N2 profile point and turns clicks on its items into
 * operation callbacks. The constructor stores the point and three flags read from the
 * watch-template manager, then builds the menu in one pass. The pass adds the point operations the
 * point supports, then an optional separator, then the add-to-polling and remove-from-polling
 * items. Each item's Name is an enum member name, and the shared click handler parses that name
 * back to choose the eUIOperationType it passes to the callback held by the base class. The flags
 * are read only once, so the menu reflects the template state at the time it was built.
 */
using System;
using JALBERIO.FXCommProN2.Client;
using System.Windows.Forms;

namespace JALBERIO.FXCommProN2.UI
{
    /// <summary>
    /// Clas of Context Menu for N2 Profile Points
    /// </summary>
    class ProfileN2PointsCommProContextMenu : CommProContextMenu
    {
        /// <summary>
        /// Item identifiers. Each menu item's Name is one of these member names, and for most items
        /// the same name is also the resource key for its text. Renaming a member therefore changes
        /// both the text lookup key and the value the click handler parses.
        /// </summary>
        private enum eProfilePointsCtxMenuUiOPerations : int
        {
            KEY_CM_PRO_PNT_READ,
            KEY_CM_PRO_PNT_WRITE,
            KEY_CM_PRO_PNT_OVERRIDE,
            KEY_CM_PRO_PNT_RELEASE,
            KEY_CM_PRO_PNT_ADDPOLLING,
            KEY_CM_PRO_PNT_REMOVEPOLLING

        }
        /// <summary>
        /// Resource keys for the polling items' text when a watch template is selected. They are
        /// used instead of the enum-member keys in that case.
        /// </summary>
        private const string KEY_CM_PRO_PNT_ADD_TEMPLATE_TXT = "KEY_CM_PRO_PNT_ADD_TEMPLATE_TXT";
        private const string KEY_CM_PRO_PNT_REMOVE_TEMPLATE_TXT = "KEY_CM_PRO_PNT_REMOVE_TEMPLATE_TXT";
        /// <summary>
        /// The point this menu is built for. Its supported operations and its state decide which
        /// point items appear.
        /// </summary>
        private ICommProN2Point _SelectedPoint;
        /// <summary>
        /// This flag and the two below are snapshots of the template manager's state taken in the
        /// constructor. Together they decide whether the polling items and their separator are
        /// shown, and they are not refreshed afterwards.
        /// </summary>
        private bool _isWatchTemplateSelected;
        private bool _isTemplateModifiable;
        private bool _isTemplateApplied;
        /// <summary>
        /// Construct the Context Menus
        /// </summary>
        /// <param name="ResManager"></param>
        /// <param name="wtm"></param>
        /// <param name="SelectedOperation"></param>
        public ProfileN2PointsCommProContextMenu(System.Resources.ResourceManager ResManager, IUIWatchTemplateManager wtm, SelectedOperationCallBack SelectedOperation, ICommProN2Point SelectedPoint)
            : base(ResManager, SelectedOperation)
        {
            // All four fields must be set before CreateProfilePointsContextMenu runs, because it
            // reads every one of them.
            _SelectedPoint = SelectedPoint;
            _isWatchTemplateSelected = wtm.IsSelectedWatch;
            _isTemplateModifiable = wtm.IsTemplateModifiable;
            // Asks whether the template applies to this point's device. The result is combined
            // with the other two flags in the polling visibility rule.
            _isTemplateApplied = wtm.IsDeviceAppliedOnTemplate(SelectedPoint.DeviceAddress);
            CreateProfilePointsContextMenu();
        }
        /// <summary>
        /// Creates the context menu for N2 points
        /// </summary>
        private void CreateProfilePointsContextMenu()
        {
            // Stays -1 when no separator is added, which tells the visibility step at the end to
            // leave the separator alone.
            int separatorPoll = -1;
            // Items follow the order of SupportedOperations. Operations without a case here add
            // nothing.
            foreach (eKeyPointOperation op in _SelectedPoint.SupportedOperations)
            {
                switch (op)
                {
                    case eKeyPointOperation.KEY_POINT_READ:
                        AddReadItemToContextMenu();
                        break;
                    case eKeyPointOperation.KEY_POINT_WRITE:
                        // Write, override and release are offered only for a point that is not
                        // attached and whose value is valid.
                        if (!_SelectedPoint.IsAttached && _SelectedPoint.IsValueValid)
                            AddWriteItemToContextMenu();
                        break;
                    case eKeyPointOperation.KEY_POINT_OVERRIDE:
                        if (!_SelectedPoint.IsAttached && _SelectedPoint.IsValueValid)
                            AddOverrideItemToContextMenu();
                        break;
                    case eKeyPointOperation.KEY_POINT_RELEASE:
                        if(!_SelectedPoint.IsAttached && _SelectedPoint.IsValueValid)
                            AddReleaseItemToContextMenu();
                        break;
                }

            }

            {
                separatorPoll = -1;
                // A separator is added only when point items already exist, so a menu holding only
                // polling items does not start with a separator.
                if (this._cxMenu.Items.Count > 0)
                {
                    AddSeparatorToContextMenu();
                    // This is the count right after the separator was added, so separatorPoll - 1
                    // is the separator's index. For example, with two point items the separator
                    // sits at index 2 and separatorPoll becomes 3.
                    separatorPoll = this._cxMenu.Items.Count;
                }
                AddAddToPollingViewToContextMenu();
            }

            {
                // Added after separatorPoll was recorded, so it does not shift the separator index
                // used below.
                AddRemoveFromPollingViewToContextMenu();
                // The separator follows the same rule as the polling items. With a template
                // selected it shows only when the template is applied and modifiable; with no
                // template selected the else branch sets it visible.
                if(separatorPoll != -1)
                    if (_isWatchTemplateSelected)
                        this._cxMenu.Items[(separatorPoll - 1)].Visible = (_isWatchTemplateSelected && _isTemplateApplied && _isTemplateModifiable);
                    else
                        this._cxMenu.Items[(separatorPoll - 1)].Visible = !_isWatchTemplateSelected;
            }

        }
        /// <summary>
        /// Adds read option a key point context menu
        /// </summary>
        private void AddReadItemToContextMenu()
        {
            ToolStripMenuItem readMenuItem = new ToolStripMenuItem();
            readMenuItem.Name = eProfilePointsCtxMenuUiOPerations.KEY_CM_PRO_PNT_READ.ToString();
            readMenuItem.Text = Utils.GetTextFromKey(_rsM, eProfilePointsCtxMenuUiOPerations.KEY_CM_PRO_PNT_READ.ToString());
            readMenuItem.Image = global::JALBERIO.FXCommProN2.UI.Properties.Resources.left;

            readMenuItem.Click += new EventHandler(_n2PointsCommProContextMenuEventHandler);

            AddItemToContextMenu(ref readMenuItem);
        }
        /// <summary>
        /// Adds write option a key point context menu
        /// </summary>
        private void AddWriteItemToContextMenu()
        {
            ToolStripMenuItem writeMenuItem = new ToolStripMenuItem();
            writeMenuItem.Name = eProfilePointsCtxMenuUiOPerations.KEY_CM_PRO_PNT_WRITE.ToString();
            writeMenuItem.Text = Utils.GetTextFromKey(_rsM, eProfilePointsCtxMenuUiOPerations.KEY_CM_PRO_PNT_WRITE.ToString());
            writeMenuItem.Image = global::JALBERIO.FXCommProN2.UI.Properties.Resources.right1;
            writeMenuItem.Click += new EventHandler(_n2PointsCommProContextMenuEventHandler);

            AddItemToContextMenu(ref writeMenuItem);
        }
        /// <summary>
        /// Adds override option a key point context menu
        /// </summary>
        private void AddOverrideItemToContextMenu()
        {
            ToolStripMenuItem overrideMenuItem = new ToolStripMenuItem();
            overrideMenuItem.Name = eProfilePointsCtxMenuUiOPerations.KEY_CM_PRO_PNT_OVERRIDE.ToString();
            overrideMenuItem.Text = Utils.GetTextFromKey(_rsM, eProfilePointsCtxMenuUiOPerations.KEY_CM_PRO_PNT_OVERRIDE.ToString());
            overrideMenuItem.Image = global::JALBERIO.FXCommProN2.UI.Properties.Resources.right;
            overrideMenuItem.Click += new EventHandler(_n2PointsCommProContextMenuEventHandler);

            AddItemToContextMenu(ref overrideMenuItem);
        }
        /// <summary>
        /// Adds release option a key point context menu
        /// </summary>
        private void AddReleaseItemToContextMenu()
        {
            // Release is offered only while the point is overridden; otherwise this method adds
            // nothing.
            if (_SelectedPoint.IsOverridden)
            {
                ToolStripMenuItem releaseMenuItem = new ToolStripMenuItem();
                releaseMenuItem.Name = eProfilePointsCtxMenuUiOPerations.KEY_CM_PRO_PNT_RELEASE.ToString();
                releaseMenuItem.Text = Utils.GetTextFromKey(_rsM, eProfilePointsCtxMenuUiOPerations.KEY_CM_PRO_PNT_RELEASE.ToString());
                releaseMenuItem.Image = global::JALBERIO.FXCommProN2.UI.Properties.Resources.undo;
                releaseMenuItem.Click += new EventHandler(_n2PointsCommProContextMenuEventHandler);
                AddItemToContextMenu(ref releaseMenuItem);
            }
        }
        /// <summary>
        /// Adds Add to Polling option to context menu
        /// </summary>
        private void AddAddToPollingViewToContextMenu()
        {
            // Visible when no template is selected, or when a selected template is applied to this
            // device and modifiable. For example, selected, applied and not modifiable gives
            // false.
            bool visible = (!_isWatchTemplateSelected || (_isWatchTemplateSelected && _isTemplateApplied && _isTemplateModifiable));
            ToolStripMenuItem watchPointMenuITem = new ToolStripMenuItem();

            watchPointMenuITem.Name = eProfilePointsCtxMenuUiOPerations.KEY_CM_PRO_PNT_ADDPOLLING.ToString();

            // Text is set only on a visible item, and its key depends on whether a template is
            // selected.
            if (visible)
            {
                if (!_isWatchTemplateSelected)
                    watchPointMenuITem.Text = Utils.GetTextFromKey(_rsM, eProfilePointsCtxMenuUiOPerations.KEY_CM_PRO_PNT_ADDPOLLING.ToString());
                else
                    watchPointMenuITem.Text = Utils.GetTextFromKey(_rsM, KEY_CM_PRO_PNT_ADD_TEMPLATE_TXT);
            }

            watchPointMenuITem.Image = global::JALBERIO.FXCommProN2.UI.Properties.Resources.new1;
            // The item is added to the menu even when it is hidden.
            watchPointMenuITem.Visible = visible;
            watchPointMenuITem.Click += new EventHandler(_n2PointsCommProContextMenuEventHandler);
            AddItemToContextMenu(ref watchPointMenuITem);
            Console.WriteLine(watchPointMenuITem.Visible);
        }
        /// <summary>
        /// Adds Remove from polling option to context menu
        /// </summary>
        private void AddRemoveFromPollingViewToContextMenu()
        {
            // Same visibility rule and text selection as the add-to-polling item.
            bool visible = (!_isWatchTemplateSelected || (_isWatchTemplateSelected && _isTemplateApplied && _isTemplateModifiable));
            ToolStripMenuItem watchPointMenuITem = new ToolStripMenuItem();

            watchPointMenuITem.Name = eProfilePointsCtxMenuUiOPerations.KEY_CM_PRO_PNT_REMOVEPOLLING.ToString();

            if (visible)
            {
                if (!_isWatchTemplateSelected)
                    watchPointMenuITem.Text = Utils.GetTextFromKey(_rsM, eProfilePointsCtxMenuUiOPerations.KEY_CM_PRO_PNT_REMOVEPOLLING.ToString());
                else
                    watchPointMenuITem.Text = Utils.GetTextFromKey(_rsM, KEY_CM_PRO_PNT_REMOVE_TEMPLATE_TXT);
            }

            watchPointMenuITem.Image = global::JALBERIO.FXCommProN2.UI.Properties.Resources.remove;
            watchPointMenuITem.Visible = visible;
            watchPointMenuITem.Click += new EventHandler(_n2PointsCommProContextMenuEventHandler);
            AddItemToContextMenu(ref watchPointMenuITem);
            Console.WriteLine(watchPointMenuITem.Visible);
        }

        /// <summary>
        /// Key point selected performance the respective tasks
        /// </summary>
        /// <param name="sender">param1</param>
        /// <param name="e">param2</param>
        private void _n2PointsCommProContextMenuEventHandler(object sender, EventArgs e)
        {
            ToolStripMenuItem selectedMenuItem = null;
            // With no callback set, clicks do nothing.
            if (_PerformSelectedOperation != null)
            {
                selectedMenuItem = sender as ToolStripMenuItem;

                // The clicked item's Name, set from an enum member in the Add methods, is parsed
                // back to that member. This mapping must stay in step with the Name each Add
                // method assigns.
                switch ((eProfilePointsCtxMenuUiOPerations)Enum.Parse(typeof(eProfilePointsCtxMenuUiOPerations), selectedMenuItem.Name))
                {
                    case eProfilePointsCtxMenuUiOPerations.KEY_CM_PRO_PNT_READ:
                        _PerformSelectedOperation(eUIOperationType.PointRead);
                        break;
                    case eProfilePointsCtxMenuUiOPerations.KEY_CM_PRO_PNT_WRITE:
                        _PerformSelectedOperation(eUIOperationType.PointWrite);
                        break;
                    case eProfilePointsCtxMenuUiOPerations.KEY_CM_PRO_PNT_OVERRIDE:
                        _PerformSelectedOperation(eUIOperationType.PointOverride);
                        break;
                    case eProfilePointsCtxMenuUiOPerations.KEY_CM_PRO_PNT_RELEASE:
                        _PerformSelectedOperation(eUIOperationType.PointRelease);
                        break;
                    case eProfilePointsCtxMenuUiOPerations.KEY_CM_PRO_PNT_ADDPOLLING:
                        // The add-to-polling item maps to WatchAdd whether or not a template is
                        // selected; only its text differs.
                        _PerformSelectedOperation(eUIOperationType.WatchAdd);
                        break;
                    case eProfilePointsCtxMenuUiOPerations.KEY_CM_PRO_PNT_REMOVEPOLLING:
                        _PerformSelectedOperation(eUIOperationType.WatchRemove);
                        break;
                }
            }
        }
    }
}
