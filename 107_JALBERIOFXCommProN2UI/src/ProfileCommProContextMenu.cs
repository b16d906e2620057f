/*
 * Builds the profile context menu: an add-all-points entry, a remove-all-points entry, a
 * separator, and a group-by submenu that offers grouping by region or by type. ShowCheckingItem is
 * meant to run before each display. It checks the submenu item that matches the current
 * visualization and asks the watch template manager whether the two point entries and the
 * separator are shown and which resource text they carry, then shows the menu. All items share one
 * click handler, which maps the clicked item's Name to an operation and reports it through the
 * base class callback.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using JALBERIO.FXCommProN2.UI.Properties;
using System.Resources;


namespace JALBERIO.FXCommProN2.UI
{
    internal class ProfileCommProContextMenu : CommProContextMenu
    {
        /// <summary>
        /// The member names are both item Names and resource keys, so the click handler can parse a
        /// Name back to a member.
        /// </summary>
        private enum eProfileCtxMenuUiOPerations
        {
            KEY_CM_PRO_GROUPBYTYPE,
            KEY_CM_PRO_GROUPBYREGION
        }


        private enum eProfileCtxMenuGroup
        {
            KEY_CM_GRP_PRO_GROUPBY
        }


        /// <summary>
        /// These strings serve as item Names, as lookup keys into the menu's Items and as resource
        /// keys for the labels; the CUSTOM keys are used only as alternate labels, never as Names.
        /// </summary>
        private const string KEY_ADD_ALL_POINTS_TO_STNDRD_WATCH = "KEY_ADD_ALL_POINTS_TO_STNDRD_WATCH";
        private const string KEY_ADD_ALL_POINTS_TO_CUSTOM_WATCH = "KEY_ADD_ALL_POINTS_TO_CUSTOM_WATCH";
        private const string KEY_REMOVE_ALL_POINTS_TO_STNDRD_WATCH = "KEY_REMOVE_ALL_POINTS_TO_STNDRD_WATCH";
        private const string KEY_REMOVE_ALL_POINTS_TO_CUSTOM_WATCH = "KEY_REMOVE_ALL_POINTS_TO_CUSTOM_WATCH";
        /// <summary>
        /// The separator's index in the menu: it follows the add and remove entries, the first two
        /// items added in CreateProfileContextMenu, so changing that order means changing this
        /// value.
        /// </summary>
        private const int ITEM_SEPARATOR_INDX = 2;

        public ProfileCommProContextMenu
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
            CreateProfileContextMenu();
        }


        public void ShowCheckingItem
        (
            Client.eProfileVisualization ViewMode,
            IUIWatchTemplateManager wtm,
            string deviceAddress
        )
        {
            ToolStripItem item = null;
            bool bIsWatchSelected = false;
            bool bIsTemplateModifiable = false;
            bool bIsDeviceAppliedOnTemplate = false;
            bool bShowAppyEveryPointIcon = false;

            // The group-by submenu is found by its localized title, the same text
            // CreateGroupByGroup used, so both lookups must use the same key.
            string grpByMenuText = Utils.GetTextFromKey(_rsM, eProfileCtxMenuGroup.KEY_CM_GRP_PRO_GROUPBY.ToString());
            string clickedItemText = string.Empty;

            // Any other ViewMode leaves clickedItemText empty, so every group-by item ends up
            // unchecked.
            switch (ViewMode)
            {
                case JALBERIO.FXCommProN2.Client.eProfileVisualization.ByRegion:
                    clickedItemText = Utils.GetTextFromKey(_rsM, eProfileCtxMenuUiOPerations.KEY_CM_PRO_GROUPBYREGION.ToString());
                    break;

                case JALBERIO.FXCommProN2.Client.eProfileVisualization.ByType:
                    clickedItemText = Utils.GetTextFromKey(_rsM, eProfileCtxMenuUiOPerations.KEY_CM_PRO_GROUPBYTYPE.ToString());
                    break;

                default:
                    break;
            } //switch (ViewMode)

            foreach (ToolStripItem tsItem in _cxMenu.Items)
            {
                if (tsItem.Text == grpByMenuText)
                {
                    // Exactly the item whose text matches is checked and all the others are
                    // cleared, so the choice behaves like a radio group.
                    foreach (ToolStripMenuItem tsMenuItem in ((ToolStripMenuItem)tsItem).DropDownItems)
                    {
                        if (tsMenuItem.Text == clickedItemText)
                        {
                            tsMenuItem.Checked = true;
                        }
                        else
                        {
                            tsMenuItem.Checked = false;
                        }
                    }

                    break;
                }
            }//foreach (ToolStripItem tsItem in _cxMenu.Items)

            bIsWatchSelected = wtm.IsSelectedWatch;
            bIsTemplateModifiable = wtm.IsTemplateModifiable;
            bIsDeviceAppliedOnTemplate = wtm.IsDeviceAppliedOnTemplate(deviceAddress);
            // The entries show when no watch is selected, or when a watch is selected, the device
            // is applied on the template and the template is modifiable. For example,
            // selected=true, applied=true and modifiable=false gives false, while selected=false
            // gives true whatever the other two are.
            bShowAppyEveryPointIcon = !bIsWatchSelected ||
                                      ((bIsWatchSelected && bIsDeviceAppliedOnTemplate) ? bIsTemplateModifiable : false);

            #region Add All Points to Active Watch
            // The item is looked up by Name, which stays KEY_ADD_ALL_POINTS_TO_STNDRD_WATCH even
            // when the text below switches to the custom label, so the click handler still
            // recognises it.
            item = _cxMenu.Items[KEY_ADD_ALL_POINTS_TO_STNDRD_WATCH];
            // The text is cleared first so that a hidden item carries no label left over from a
            // previous call.
            item.Text = string.Empty;
            item.Visible = bShowAppyEveryPointIcon;

            if (bShowAppyEveryPointIcon)
            {
                if (bIsWatchSelected)
                {
                    item.Text = Utils.GetTextFromKey(_rsM, KEY_ADD_ALL_POINTS_TO_CUSTOM_WATCH);
                }
                else
                {
                    item.Text = Utils.GetTextFromKey(_rsM, KEY_ADD_ALL_POINTS_TO_STNDRD_WATCH);
                }
            }
            #endregion

            #region Remove All Points From Active Watch
            item = _cxMenu.Items[KEY_REMOVE_ALL_POINTS_TO_STNDRD_WATCH];
            item.Text = string.Empty;
            item.Visible = bShowAppyEveryPointIcon;

            if (bShowAppyEveryPointIcon)
            {
                if (bIsWatchSelected)
                {
                    item.Text = Utils.GetTextFromKey(_rsM, KEY_REMOVE_ALL_POINTS_TO_CUSTOM_WATCH);
                }
                else
                {
                    item.Text = Utils.GetTextFromKey(_rsM, KEY_REMOVE_ALL_POINTS_TO_STNDRD_WATCH);
                }
            }
            #endregion

            // The separator follows the same visibility, so no lone separator remains when both
            // point entries are hidden.
            _cxMenu.Items[ITEM_SEPARATOR_INDX].Visible = bShowAppyEveryPointIcon;
            Show();
        }


        /// <summary>
        /// The call order fixes the item indexes that ITEM_SEPARATOR_INDX and ShowCheckingItem
        /// depend on.
        /// </summary>
        private void CreateProfileContextMenu()
        {
            AddAddEveryPointToPollingViewToContextMenu();
            AddRemoveEveryPointFromPollingViewToContextMenu();
            AddSeparatorToContextMenu();
            CreateGroupByGroup();
        }


        private void CreateGroupByGroup()
        {
            ToolStripMenuItem item = null;
            List<ToolStripMenuItem> items = new List<ToolStripMenuItem>();

            #region GroupByRegion Menu Item
            item = new ToolStripMenuItem();
            item.Name = eProfileCtxMenuUiOPerations.KEY_CM_PRO_GROUPBYREGION.ToString();
            item.Text = Utils.GetTextFromKey(_rsM, eProfileCtxMenuUiOPerations.KEY_CM_PRO_GROUPBYREGION.ToString());
            // Both group-by items share the general handler, which tells them apart by Name.
            item.Click += new EventHandler(_contextMenuEventHandler);
            items.Add(item);
            #endregion


            #region GroupByType Menu Item
            item = new ToolStripMenuItem();
            item.Name = eProfileCtxMenuUiOPerations.KEY_CM_PRO_GROUPBYTYPE.ToString();
            item.Text = Utils.GetTextFromKey(_rsM, eProfileCtxMenuUiOPerations.KEY_CM_PRO_GROUPBYTYPE.ToString());
            item.Click += new EventHandler(_contextMenuEventHandler);
            items.Add(item);
            #endregion


            string grpByMenuText = Utils.GetTextFromKey(_rsM, eProfileCtxMenuGroup.KEY_CM_GRP_PRO_GROUPBY.ToString());
            AddGroupToContextMenu(ref items, grpByMenuText);
        }


        private void CheckSenderInsideGroupByGroup(object sender)
        {
            string GroupOptionsText = Utils.GetTextFromKey(_rsM, eProfileCtxMenuGroup.KEY_CM_GRP_PRO_GROUPBY.ToString());
            CheckSender(sender, GroupOptionsText);
        }


        private void AddAddEveryPointToPollingViewToContextMenu()
        {
            ToolStripMenuItem ctxItem = new ToolStripMenuItem();
            ctxItem.Name = KEY_ADD_ALL_POINTS_TO_STNDRD_WATCH;
            ctxItem.Text = Utils.GetTextFromKey(_rsM, KEY_ADD_ALL_POINTS_TO_STNDRD_WATCH);
            ctxItem.Image = Resources.new1;
            ctxItem.Click += new EventHandler(_contextMenuEventHandler);

            base.AddItemToContextMenu(ref ctxItem);
        }

        private void AddRemoveEveryPointFromPollingViewToContextMenu()
        {
            ToolStripMenuItem ctxItem = new ToolStripMenuItem();
            ctxItem.Name = KEY_REMOVE_ALL_POINTS_TO_STNDRD_WATCH;
            ctxItem.Text = Utils.GetTextFromKey(_rsM, KEY_REMOVE_ALL_POINTS_TO_STNDRD_WATCH);
            ctxItem.Image = Resources.remove;
            ctxItem.Click += new EventHandler(_contextMenuEventHandler);

            base.AddItemToContextMenu(ref ctxItem);
        }



        /// <summary>
        /// Does nothing when no callback was supplied, and that includes not updating the group-by
        /// check marks.
        /// </summary>
        private void _contextMenuEventHandler(object sender, EventArgs e)
        {
            ToolStripMenuItem tsMenuItem = null;
            object selectedOperation = null;

            if (_PerformSelectedOperation != null)
            {
                tsMenuItem = sender as ToolStripMenuItem;


                selectedOperation = tsMenuItem.Name;

                // The two point-entry Names are not enum members, so they are handled first and
                // return before Enum.Parse, which would throw on them.
                if (selectedOperation.ToString() == KEY_ADD_ALL_POINTS_TO_STNDRD_WATCH)
                {
                    _PerformSelectedOperation(eUIOperationType.EveryWatchAdd);
                    return;
                }

                if (selectedOperation.ToString() == KEY_REMOVE_ALL_POINTS_TO_STNDRD_WATCH)
                {
                    _PerformSelectedOperation(eUIOperationType.EveryWatchRemove);
                    return;
                }


                selectedOperation = Enum.Parse(typeof(eProfileCtxMenuUiOPerations), tsMenuItem.Name);

                switch ((eProfileCtxMenuUiOPerations)selectedOperation)
                {
                    case eProfileCtxMenuUiOPerations.KEY_CM_PRO_GROUPBYTYPE:
                        // The check marks are updated through CheckSender with the submenu title
                        // before the operation is reported.
                        CheckSenderInsideGroupByGroup(sender);
                        _PerformSelectedOperation(eUIOperationType.UI_ProfileMgr_GroupByType);
                        break;


                    case eProfileCtxMenuUiOPerations.KEY_CM_PRO_GROUPBYREGION:
                        CheckSenderInsideGroupByGroup(sender);
                        _PerformSelectedOperation(eUIOperationType.UI_ProfileMgr_GroupByRegion);
                        break;


                    default:
                        break;
                }
            }
        }
    }
}
