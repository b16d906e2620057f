/*
 * Shows the application's device tree in a JALBERIOGrid whose cells come from a
 * NetworkViewTableModel, with device icons loaded from the "Devices" folder under the builder's
 * root directory. The host fills the grid with RefreshGrid, which rebuilds every row from the root
 * item, and then works on those rows through EnableRow, ExpandAllNodes and RemoveAllRows. User
 * edits come in through cell validation and the context menu. Each edit changes the
 * NetworkViewItem first, raises the matching event with the item's serialized XML, and restores
 * the old value if the host cancels. An accepted add or remove updates both the parent's Children
 * list and the grid rows, so model and tree stay in step.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using JALBERIO.UI.UserControls.TableDataGridView;

namespace JALBERIO.FX.UI.NetworkViewer
{
    /// <summary>
    /// The network viewer the FX Builder embeds in its own window: the device tree of the
    /// application (the controller, its gateways and IOMs) with their N2 addresses. Every change
    /// the user makes is offered to the host first through the four events; a host that sets
    /// bCancel keeps the tree as it was.
    /// </summary>
    public partial class NetworkViewFrm : Form
    {
        /// <summary>
        /// bCancel is passed by ref, so a handler vetoes a change by setting it to true. With
        /// several subscribers, each handler sees the value left by the ones before it.
        /// </summary>
        public delegate void NetworkChangeDelegate(string strXml, ref bool bCancel);

        public event NetworkChangeDelegate OnDeviceAdded;
        public event NetworkChangeDelegate OnDeviceChanged;
        public event NetworkChangeDelegate OnDeviceAddressChanged;
        /// <summary>
        /// Passes the removed device's key, not its XML.
        /// </summary>
        public event NetworkChangeDelegate OnDeviceRemoved;

        /// <summary>
        /// Win32 call that SetParentWnd uses to move this form's window handle under the host's
        /// window.
        /// </summary>
        [DllImport("user32.dll", SetLastError = true)]
        private static extern IntPtr SetParent(IntPtr hWndChild, IntPtr hWndNewParent);

        private IconManager m_oIconManager;
        /// <summary>
        /// Shared by the grid and by EnableRow, which asks it to repaint one row after the Enable
        /// flag changes.
        /// </summary>
        private NetworkViewTableModel m_oTableModel;
        /// <summary>
        /// Null until RefreshGrid runs, and reset to null by RemoveAllRows.
        /// </summary>
        private NetworkViewItem m_oRootItem = null;
        /// <summary>
        /// Stays "SI" until the host calls SetMeasureSystem.
        /// </summary>
        private string m_strMeasureSystem = "SI";

        public NetworkViewFrm(string strFXBuilderRootDir)
        {
            InitializeComponent();

            m_oIconManager = new IconManager(Path.Combine(strFXBuilderRootDir, "Devices"));
            m_oTableModel = new NetworkViewTableModel(m_oIconManager, m_oContextMenu);
            m_oGrid.TableModel = m_oTableModel;
            m_oGrid.OnCellValidating += new JALBERIOGridCellEventHandler(m_oGrid_OnCellValidating);

            // Adds one submenu item per IOMType member. The item's Name holds the type name,
            // because mnuAddIom_Click reads it from the sender to set the new IOM's SubType.
            foreach (string strIomType in Enum.GetNames(typeof(IOMType)))
            {
                ToolStripMenuItem oMenuItem = new ToolStripMenuItem(strIomType);
                oMenuItem.Name = strIomType;
                oMenuItem.Click += new EventHandler(mnuAddIom_Click);
                mnuAddIom.DropDownItems.Add(oMenuItem);
            }
        }

        public string MeasureSystem
        {
            get { return m_strMeasureSystem; }
        }

        public NetworkViewItem RootItem
        {
            get { return m_oRootItem; }
        }

        #region Host calls

        public void RefreshGrid(NetworkViewItem oRootItem)
        {
            // Rows are rebuilt from scratch on each call, and every level is expanded afterwards
            // because int.MaxValue is passed as the depth.
            m_oGrid.RemoveAllRows();
            m_oRootItem = oRootItem;
            pAddRow(null, oRootItem);
            m_oGrid.ExpandAllNodes(int.MaxValue);
        }

        public void EnableRow(string sDevKey, bool bEnable)
        {
            JALBERIOGridRow oRow = pGetRow(sDevKey);
            // An unknown key is ignored silently.
            if (oRow == null) return;

            // Only gateways and IOMs carry an Enable flag. Any other item is simply repainted
            // unchanged.
            if (oRow.BoundItem is GatewayNetworkItem)
                ((GatewayNetworkItem)oRow.BoundItem).Enable = bEnable;
            else if (oRow.BoundItem is IomNetworkItem)
                ((IomNetworkItem)oRow.BoundItem).Enable = bEnable;
            m_oTableModel.RefreshRow(oRow);
        }

        public void SetMeasureSystem(string strMeasureSystem)
        {
            m_strMeasureSystem = strMeasureSystem;
        }

        /// <summary>
        /// Docks the viewer inside the host's window; IntPtr.Zero leaves it a window of its own.
        /// </summary>
        public void SetParentWnd(IntPtr hWndParent)
        {
            if (hWndParent == IntPtr.Zero) return;

            // The form must stop being a top-level window before it can live inside another
            // window, and its border is dropped so it fits the host's area.
            TopLevel = false;
            FormBorderStyle = FormBorderStyle.None;
            SetParent(Handle, hWndParent);
        }

        public void ExpandAllNodes(int nLevel)
        {
            m_oGrid.ExpandAllNodes(nLevel);
        }

        public void RemoveAllRows()
        {
            m_oGrid.RemoveAllRows();
            m_oRootItem = null;
        }

        #endregion

        #region User actions

        /// <summary>
        /// Name and address edits: the address must be in range and free among the siblings.
        /// </summary>
        private void m_oGrid_OnCellValidating(object sender, JALBERIOGridCellEventArgs e)
        {
            NetworkViewItem oItem = (NetworkViewItem)e.BoundRow.BoundItem;
            string strValue = Convert.ToString(e.Value);
            bool bCancel = false;

            if (e.ColumnIndex == (int)NetworkViewColumns.Address)
            {
                int nAddress;
                // Text that is not a number, or an unchanged address, returns without cancelling:
                // the item stays as it was and no event is raised.
                if (!int.TryParse(strValue, out nAddress) || nAddress == oItem.N2Address) return;

                // Builds a copy of the parent's children so that removing this item does not touch
                // the real list. Removing it lets the item keep its own current address without a
                // clash. The root has no siblings, so only the range check applies to it.
                List<NetworkViewItem> oSiblings = new List<NetworkViewItem>(oItem.IsRoot ? new NetworkViewItem[0] : pGetParent(e.BoundRow).Children.ToArray());
                oSiblings.Remove(oItem);
                if (nAddress < AddressManager.K_MIN_ADDRESS || nAddress > AddressManager.K_MAX_ADDRESS ||
                    !new AddressManager().CheckAddress(oSiblings, nAddress))
                {
                    e.Cancel = true;
                    return;
                }

                // The address is written before the event is raised, so Serialize already carries
                // the new value. It is put back if the host cancels.
                int nOldAddress = oItem.N2Address;
                oItem.N2Address = nAddress;
                if (OnDeviceAddressChanged != null) OnDeviceAddressChanged(oItem.Serialize(), ref bCancel);
                if (bCancel)
                {
                    oItem.N2Address = nOldAddress;
                    e.Cancel = true;
                }
            }
            else if (e.ColumnIndex == (int)NetworkViewColumns.Device)
            {
                // An empty name, or a name equal to the current one, is skipped without cancelling
                // the edit.
                if (strValue == "" || strValue == oItem.Name) return;

                string strOldName = oItem.Name;
                oItem.Name = strValue;
                if (OnDeviceChanged != null) OnDeviceChanged(oItem.Serialize(), ref bCancel);
                if (bCancel)
                {
                    oItem.Name = strOldName;
                    e.Cancel = true;
                }
            }
        }

        private void m_oContextMenu_Opening(object sender, System.ComponentModel.CancelEventArgs e)
        {
            JALBERIOGridRow oRow = pGetCurrentRow();
            if (oRow == null)
            {
                e.Cancel = true;
                return;
            }
            NetworkViewItem oItem = (NetworkViewItem)oRow.BoundItem;
            mnuAddIom.Enabled = oItem.SupportIomDevice;
            mnuRemove.Enabled = !oItem.IsRoot;
        }

        /// <summary>
        /// A new IOM of the chosen type under the current device, at the first free address; the device is expanded
        /// so that the new IOM shows (a first child row starts hidden).
        /// </summary>
        private void mnuAddIom_Click(object sender, EventArgs e)
        {
            JALBERIOGridRow oParentRow = pGetCurrentRow();
            if (oParentRow == null) return;
            NetworkViewItem oParent = (NetworkViewItem)oParentRow.BoundItem;
            if (!oParent.SupportIomDevice) return;

            // The IOM is built completely before the host sees it, so the XML it receives already
            // has the key, address and name.
            IomNetworkItem oIom = new IomNetworkItem(oParent);
            oIom.Type = NetworkItemType.IOM.ToString();
            oIom.SubType = ((ToolStripItem)sender).Name;
            oIom.Device = oIom.SubType;
            oIom.Enable = true;
            oIom.Key = Guid.NewGuid().ToString();
            // The address is the first one free among the parent's existing children. A type T
            // placed at address 4 is therefore named "T_4".
            oIom.N2Address = new AddressManager().GetNextFreeAddress(oParent.Children);
            oIom.Name = oIom.SubType + "_" + oIom.N2Address;

            bool bCancel = false;
            if (OnDeviceAdded != null) OnDeviceAdded(oIom.Serialize(), ref bCancel);
            if (bCancel) return;

            // The IOM is attached to the model and the grid only after the host has accepted it.
            oParent.Add(oIom);
            pAddRow(oParentRow, oIom);
            oParentRow.ShowChildrenNodes();
        }

        private void mnuRemove_Click(object sender, EventArgs e)
        {
            JALBERIOGridRow oRow = pGetCurrentRow();
            if (oRow == null) return;
            NetworkViewItem oItem = (NetworkViewItem)oRow.BoundItem;
            if (oItem.IsRoot) return;

            bool bCancel = false;
            // The host is asked first. Only when it does not cancel is the item taken out of its
            // parent's Children list and its row removed from the grid.
            if (OnDeviceRemoved != null) OnDeviceRemoved(oItem.Key, ref bCancel);
            if (bCancel) return;

            pGetParent(oRow).Children.Remove(oItem);
            m_oGrid.RemoveRow(oRow);
        }

        #endregion

        #region Privates

        /// <summary>
        /// Adds the item's row and then, recursively, its children's rows under it, so the grid
        /// shows each parent ahead of its subtree.
        /// </summary>
        private void pAddRow(JALBERIOGridRow oParentRow, NetworkViewItem oItem)
        {
            JALBERIOGridRow oRow = m_oGrid.AddRow(oParentRow, oItem);
            if (oItem.HasChildren)
            {
                foreach (NetworkViewItem oChild in oItem.Children)
                {
                    pAddRow(oRow, oChild);
                }
            }
        }

        private NetworkViewItem pGetParent(JALBERIOGridRow oRow)
        {
            // The row must have a parent node, so callers keep the root row away from this method.
            return (NetworkViewItem)oRow.ParentNode.BoundItem;
        }

        private JALBERIOGridRow pGetCurrentRow()
        {
            if (m_oGrid.CurrentCell == null) return null;
            return m_oGrid.CurrentCell.OwningRow as JALBERIOGridRow;
        }

        private JALBERIOGridRow pGetRow(string sDevKey)
        {
            // Linear scan that returns the first row whose item key matches, or null if none does.
            foreach (DataGridViewRow oRow in m_oGrid.Rows)
            {
                JALBERIOGridRow oGridRow = oRow as JALBERIOGridRow;
                if (oGridRow != null && ((NetworkViewItem)oGridRow.BoundItem).Key == sDevKey) return oGridRow;
            }
            return null;
        }

        #endregion
    }
}
