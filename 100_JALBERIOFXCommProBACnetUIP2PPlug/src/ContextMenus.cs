/*
 * Builds the right-click menus for binding and device lists, each on a single ContextMenuStrip
 * that the base class creates. A subclass constructor stores the objects the menu will act on and
 * adds its items through the protected helpers. The caller then calls Show to open the menu at the
 * mouse. Click handlers hand off to a manager: ObjectBindingManager creates or removes bindings,
 * and NetworkManager opens the device form or removes devices. The state a handler uses is
 * captured at construction, so a menu acts on the selection that existed when it was built.
 */
namespace JALBERIO.FXCommProBACnet.UI.P2PPlugin
{
    using System;
    using System.Collections.Generic;
    using System.Windows.Forms;

    /// <summary>
    /// Holds the shared menu and the helpers that add items, separators and submenu groups; the
    /// base constructor runs before a subclass constructor, so _menu already exists when subclasses
    /// call these helpers.
    /// </summary>
    abstract class BaseContextMenu
    {
        protected ContextMenuStrip _menu;

        public BaseContextMenu()
        {
            _menu = new ContextMenuStrip();
        }

        public void Show()
        {
            // Cursor.Position is in screen coordinates, which is what this Show overload takes, so
            // the menu opens wherever the pointer is at the moment of the call.
            _menu.Show(Cursor.Position);
        }

        protected void AddItemsToContextMenu(ref List<ToolStripMenuItem> ItemsToAdd)
        {
            for (int i = 0; i < ItemsToAdd.Count; i++)
                _menu.Items.Add(ItemsToAdd[i]);
        }

        protected void AddItemToContextMenu(ref ToolStripMenuItem ItemsToAdd)
        {
            _menu.Items.Add(ItemsToAdd);

        }

        /// <summary>
        /// Puts the items under one submenu titled GroupName; an empty list adds nothing, so
        /// callers can pass a list that may be empty without creating an empty submenu. The other
        /// overloads follow the same rule and differ only in item type and an icon.
        /// </summary>
        protected void AddGroupToContextMenu(ref List<ToolStripItem> GroupToAdd, string GroupName)
        {
            ToolStripMenuItem group = new ToolStripMenuItem();

            if (GroupToAdd.Count != 0)
            {
                group.Text = GroupName;
                for (int i = 0; i < GroupToAdd.Count; i++)
                    group.DropDownItems.Add(GroupToAdd[i]);

                _menu.Items.Add(group);
            }
        }

        protected void AddGroupToContextMenu(ref List<ToolStripMenuItem> GroupToAdd, string GroupName)
        {
            ToolStripMenuItem group = new ToolStripMenuItem();

            if (GroupToAdd.Count != 0)
            {
                group.Text = GroupName;
                for (int i = 0; i < GroupToAdd.Count; i++)
                    group.DropDownItems.Add(GroupToAdd[i]);

                _menu.Items.Add(group);
            }
        }

        protected void AddGroupToContextMenu(ref List<ToolStripItem> GroupToAdd, string GroupName, System.Drawing.Image GroupImage)
        {
            ToolStripMenuItem group = new ToolStripMenuItem();
            group.Image = GroupImage;

            if (GroupToAdd.Count != 0)
            {
                group.Text = GroupName;
                for (int i = 0; i < GroupToAdd.Count; i++)
                    group.DropDownItems.Add(GroupToAdd[i]);

                _menu.Items.Add(group);
            }
        }

        protected void AddGroupToContextMenu(ref List<ToolStripMenuItem> GroupToAdd, string GroupName, System.Drawing.Image GroupImage)
        {
            ToolStripMenuItem group = new ToolStripMenuItem();
            group.Image = GroupImage;

            if (GroupToAdd.Count != 0)
            {
                group.Text = GroupName;

                for (int i = 0; i < GroupToAdd.Count; i++)
                    group.DropDownItems.Add(GroupToAdd[i]);

                _menu.Items.Add(group);
            }
        }

        protected void AddSeparatorToContextMenu()
        {
            ToolStripSeparator separator = new ToolStripSeparator();
            _menu.Items.Add(separator);
        }


        /// <summary>
        /// Gives radio-button behavior to one submenu: finds the first top-level item whose Text
        /// equals GroupName, checks the clicked entry and unchecks every other entry under it.
        /// Matching is by displayed text, so GroupName must be the same string used when the group
        /// was added; if no text matches, no check mark changes.
        /// </summary>
        protected void CheckSender(Object sender, string GroupName)
        {
            foreach (ToolStripItem tmp in _menu.Items)
            {
                if (tmp.Text == GroupName)
                {
                    foreach (ToolStripMenuItem mi in ((ToolStripMenuItem)tmp).DropDownItems)
                    {
                        if (mi == (ToolStripMenuItem)sender)
                        {
                            mi.Checked = true;
                        }
                        else
                        {
                            mi.Checked = false;
                        }
                    }
                    // Stops at the first match, so only one submenu is updated even if two share
                    // the same text.
                    break;
                }
            }


        }


    }

    /// <summary>
    /// Shows one action, chosen by the constructor: a bind item when built with a tree node, or a
    /// remove-binding item when built with selected grid rows. Each constructor fills only its own
    /// field and wires only its own handler, so each handler reads just the field its constructor
    /// set.
    /// </summary>
    class BindingContextMenu : BaseContextMenu
    {
        #region Member Variables

        protected ObjectBindingManager _objectBindingManager;
        protected DataGridViewSelectedRowCollection _rows;
        protected BindableTreeNode _node;

        #endregion

        public BindingContextMenu(ObjectBindingManager objectBindingManager, BindableTreeNode node)
        {
            _objectBindingManager = objectBindingManager;
            _node = node;

            _CreateAddItem();
        }

        public BindingContextMenu(ObjectBindingManager objectBindingManager, DataGridViewSelectedRowCollection rows)
        {
            _objectBindingManager = objectBindingManager;
            _rows = rows;

            _CreateRemoveItem();
        }

        #region Create/Remove Items

        protected virtual void _CreateAddItem()
        {
            BACnetResourcesManager resourceManager = BACnetResourcesManager.Instance();
            string name = resourceManager.GetTextFromKey(eLocalization.KEY_CTX_MENU_BIND);

            ToolStripMenuItem itemToAdd = new ToolStripMenuItem(name);
            itemToAdd.Enabled = true;
            itemToAdd.Image = Properties.Resources.bind.ToBitmap();
            itemToAdd.Click += new EventHandler(_Bind_Click);

            AddItemToContextMenu(ref itemToAdd);
        }

        protected virtual void _CreateRemoveItem()
        {
            BACnetResourcesManager resourceManager = BACnetResourcesManager.Instance();
            string name = resourceManager.GetTextFromKey(eLocalization.KEY_CTX_MENU_REMOVE_BINDING);

            ToolStripMenuItem itemToAdd = new ToolStripMenuItem(name);
            itemToAdd.Enabled = true;
            itemToAdd.Image = Properties.Resources.remove.ToBitmap();
            itemToAdd.Click += new EventHandler(_Remove_Click);

            AddItemToContextMenu(ref itemToAdd);
        }

        #endregion

        #region Click Handlers
      
        protected void _Bind_Click(Object sender, EventArgs e)
        {
            // Hands the node captured at construction to the binding manager, which creates a new
            // binding row for it.
            _objectBindingManager.CreateNewBindingRow(_node);
        }

        protected void _Remove_Click(Object sender, EventArgs e)
        {
            // Skips rows that are not ObjectBindingRow; for each binding row it first removes the
            // binding through the P2P manager, then removes the row from the grid, so engine and
            // grid are updated together, row by row.
            foreach (DataGridViewRow row in _rows)
            {
                ObjectBindingRow bindingRow = row as ObjectBindingRow;

                if (bindingRow != null)
                {
                    _objectBindingManager.ServiceManager.P2PManager.RemoveBinding(bindingRow.Binding);

                    _objectBindingManager.BindingGrid.Rows.Remove(row);
                }
            }
        }
        #endregion ClickHandlers

    } // END CLASS BindingContextMenu

    /// <summary>
    /// Shows one item that depends on the selection at construction: with no selected server
    /// entries, an add-devices item that opens the network form; otherwise, a remove-device item
    /// for those entries.
    /// </summary>
    class NetworkContextMenu : BaseContextMenu
    {
        #region MemberVariables

        protected NetworkManager _networkManager;
        protected List<ServerListViewItem> _serverItems;

        #endregion

        public NetworkContextMenu(NetworkManager networkManager, ListView.SelectedListViewItemCollection serverItems)
        {
            _networkManager = networkManager;

            _serverItems = new List<ServerListViewItem>();
            // Keeps only ServerListViewItem entries, so a selection that holds none of them counts
            // as empty and produces the add-devices item.
            foreach (ListViewItem item in serverItems)
            {
                ServerListViewItem serverItem = item as ServerListViewItem;
                if (serverItem != null)
                {
                    _serverItems.Add(serverItem);
                }

            }

            _CreateContextMenu();
        }

        #region Create/Remove Items

        protected virtual void _CreateContextMenu()
        {
            if (_serverItems.Count == 0)
            {
                _addRetrieveControllerInfo();
            }
            else
            {
                _addRemoveControllerInfo();
            }
        }


        protected void _addRetrieveControllerInfo()
        {
            BACnetResourcesManager resourceManager = BACnetResourcesManager.Instance();
            string name = resourceManager.GetTextFromKey(eLocalization.KEY_MENU_ITEM_ADD_DEVICES);

            ToolStripMenuItem itemToAdd = new ToolStripMenuItem(name);
            itemToAdd.Enabled = true;
            itemToAdd.Image = Properties.Resources.scan.ToBitmap();
            itemToAdd.Click += new EventHandler(_RetrieveInfos_Click);

            AddItemToContextMenu(ref itemToAdd);
        }

        protected void _addRemoveControllerInfo()
        {
            BACnetResourcesManager resourceManager = BACnetResourcesManager.Instance();
            string name = resourceManager.GetTextFromKey(eLocalization.KEY_CTX_MENU_REMOVE_DEVICE);

            ToolStripMenuItem itemToAdd = new ToolStripMenuItem(name);
            itemToAdd.Enabled = true;
            itemToAdd.Image = Properties.Resources.remove.ToBitmap();
            itemToAdd.Click += new EventHandler(_Remove_Click);

            AddItemToContextMenu(ref itemToAdd);
        }

        #endregion

        #region Click Handlers

        protected void _RetrieveInfos_Click(Object sender, EventArgs e)
        {
            _networkManager.LaunchNetworkForm();
        }

        protected void _Remove_Click(Object sender, EventArgs e)
        {
            // Passes the whole filtered list in one call, so all selected servers go to the
            // network manager together.
            _networkManager.Remove(_serverItems);
        }
        #endregion ClickHandlers
    } // END CLASS NetworkContextMenu

} // END NAMESPACE JALBERIO.FXCommProBACnet.UI.P2PPlugin
