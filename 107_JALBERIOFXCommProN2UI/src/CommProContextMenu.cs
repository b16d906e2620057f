/*
 * Builds a Windows Forms context menu for subclasses. They add items, separators and named submenu
 * groups through the protected helpers, in the order they call them, then open it at the mouse
 * cursor with Show. The constructor creates the empty strip and stores a resource manager and a
 * callback taking an eUIOperationType, both left for subclasses to use. CheckSender makes one
 * group act like radio buttons by checking only the clicked entry in that group's submenu.
 */
using System.Collections.Generic;
using System.Windows.Forms;

namespace JALBERIO.FXCommProN2.UI
{
    abstract class CommProContextMenu
    {               
        /// <summary>
        /// Created once in the constructor; every helper appends to this same strip, so items
        /// appear in call order.
        /// </summary>
        protected ContextMenuStrip _cxMenu = null;

        protected System.Resources.ResourceManager _rsM = null;


        public delegate void SelectedOperationCallBack(eUIOperationType OperationType);

        /// <summary>
        /// Stored as given, possibly null; nothing in this class invokes it.
        /// </summary>
        protected SelectedOperationCallBack _PerformSelectedOperation = null;


        public CommProContextMenu(System.Resources.ResourceManager ResManager,
            SelectedOperationCallBack SelectedOperation)
        {
            this._rsM = ResManager;
            this._cxMenu = new ContextMenuStrip();

            this._PerformSelectedOperation = SelectedOperation;
        }

        public void Show()
        {
            // Uses the mouse position in screen coordinates at the moment of the call, so the menu
            // opens where the user clicked.
            this._cxMenu.Show(System.Windows.Forms.Cursor.Position);
        }

        protected void AddItemsToContextMenu(ref List<ToolStripMenuItem> ItemsToAdd)
        {


            // Items are appended in list order after whatever the strip already holds.
            for (int i = 0; i < ItemsToAdd.Count; i++)
            {                
                this._cxMenu.Items.Add(ItemsToAdd[i]);
            }

        }


        protected void AddItemToContextMenu(ref ToolStripMenuItem ItemsToAdd)
        {                        
            this._cxMenu.Items.Add(ItemsToAdd);
        }

        protected void AddGroupToContextMenu(ref List<ToolStripItem> GroupToAdd, string GroupName)
        {                                                
            ToolStripMenuItem oGroup = new ToolStripMenuItem();

            // An empty list adds nothing, so no blank submenu header appears.
            if (GroupToAdd.Count != 0)
            {                
                oGroup.Text = GroupName;

                for (int i = 0; i < GroupToAdd.Count; i++)
                {                    
                    oGroup.DropDownItems.Add(GroupToAdd[i]);
                }

                this._cxMenu.Items.Add(oGroup);
            }       
        }

        protected void AddGroupToContextMenu(ref List<ToolStripMenuItem> GroupToAdd, string GroupName)
        {
            ToolStripMenuItem oGroup = new ToolStripMenuItem();

            if (GroupToAdd.Count != 0)
            {
                oGroup.Text = GroupName;

                for (int i = 0; i < GroupToAdd.Count; i++)
                {
                    oGroup.DropDownItems.Add(GroupToAdd[i]);
                }

                this._cxMenu.Items.Add(oGroup);
            }
        }

        protected void AddGroupToContextMenu(ref List<ToolStripItem> GroupToAdd, string GroupName, System.Drawing.Image GroupImage)
        {                   
            ToolStripMenuItem oGroup = new ToolStripMenuItem();

            // The image is set before the empty check, but the header is dropped anyway when the
            // list is empty.
            oGroup.Image = GroupImage;

            if (GroupToAdd.Count != 0)
            {                
                oGroup.Text = GroupName;

                for (int i = 0; i < GroupToAdd.Count; i++)
                {                    
                    oGroup.DropDownItems.Add(GroupToAdd[i]);
                }

                this._cxMenu.Items.Add(oGroup);
            }       
        }

        protected void AddGroupToContextMenu(ref List<ToolStripMenuItem> GroupToAdd, string GroupName, System.Drawing.Image GroupImage)
        {
            ToolStripMenuItem oGroup = new ToolStripMenuItem();

            oGroup.Image = GroupImage;

            if (GroupToAdd.Count != 0)
            {
                oGroup.Text = GroupName;

                for (int i = 0; i < GroupToAdd.Count; i++)
                {
                    oGroup.DropDownItems.Add(GroupToAdd[i]);
                }

                this._cxMenu.Items.Add(oGroup);
            }
        }


        protected void AddSeparatorToContextMenu()
        {
            ToolStripSeparator oSeparator = new ToolStripSeparator();                        
            this._cxMenu.Items.Add(oSeparator);
        }


        /// <summary>
        /// Finds the first top-level item whose text equals GroupName, then checks the sender and
        /// unchecks every other entry in its submenu. For a group with entries A, B and C, clicking
        /// B leaves only B checked. If no top-level item matches, nothing changes.
        /// </summary>
        protected void CheckSender(object sender, string GroupName)
        {                        
            foreach (ToolStripItem dr in this._cxMenu.Items)
            {
                if (dr.Text == GroupName)
                {
                    foreach (ToolStripMenuItem drItem in ((ToolStripMenuItem)dr).DropDownItems)
                    {
                        // Compares references, so only the exact menu item that raised the event
                        // is checked.
                        if (drItem == (ToolStripMenuItem)sender)
                        {
                            drItem.Checked = true;
                        }
                        else
                        {
                            drItem.Checked = false;
                        }
                    }

                    // Stops after the first matching group, so a later item with the same text is
                    // left alone.
                    break;
                }
            }
        }
    }
}
