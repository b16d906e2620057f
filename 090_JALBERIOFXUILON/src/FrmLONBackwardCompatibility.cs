/*
 * Lists a legacy LON profile's NVItems and then its CPItems in a read-only grid sorted by LON
 * index. The user can either confirm or ask for the one-way switch to fast map. Both buttons close
 * the form with DialogResult.OK, so the caller tells them apart by reading MustSwitchMode.
 */
using System;
using System.Windows.Forms;
using JALBERIO.Common.UoM;
using JALBERIO.FX.Profiles;
using JALBERIO.FX.Profiles.LON;
using JALBERIO.FX.UI.LON.Control;

namespace JALBERIO.FX.UI.LON
{
    /// <summary>
    /// Shows a legacy (backward compatibility) LON profile without functional blocks. The profile
    /// is edited in place; the only change offered is the one-way switch to fast map.
    /// </summary>
    public partial class FrmLONBackwardCompatibility : Form, ISwitchableForm
    {
        private LONProfile m_oLONProfile;
        private MeasureSystem m_eMeasureSystem;
        /// <summary>
        /// Set only after the user confirms the irreversible switch; it is read through
        /// MustSwitchMode.
        /// </summary>
        private bool m_bSwitchMode = false;

        public FrmLONBackwardCompatibility(NetworkProfile networkProfile, LONProfile profile, MeasureSystem measureSystem, JALBERIO.Common.DBConnections connections)
        {
            m_oLONProfile = profile;
            m_eMeasureSystem = measureSystem;
            InitializeComponent();
            this.Text = "LON Protocol - (Backward Compatibility Mode)";
            pLoadGrid();
        }

        public bool MustSwitchMode
        {
            get { return m_bSwitchMode; }
        }

        private void pLoadGrid()
        {
            grdNetworkItems.Rows.Clear();
            for (int i = 0; i < m_oLONProfile.NVItems.Count; i++)
                grdNetworkItems.Rows.Add(new DataGridViewRowCompatibilityMode(m_oLONProfile, m_oLONProfile.NVItems[i], m_eMeasureSystem));
            for (int i = 0; i < m_oLONProfile.CPItems.Count; i++)
                grdNetworkItems.Rows.Add(new DataGridViewRowCompatibilityMode(m_oLONProfile, m_oLONProfile.CPItems[i], m_eMeasureSystem));
            // The initial order is ascending by LON index.
            grdNetworkItems.Sort(new BackwardCompatibilityRowComparer(SortOrder.Ascending, (int)EnumBackwardCompColType.LONIndex));
        }

        private void grdNetworkItems_ColumnHeaderMouseClick(object sender, DataGridViewCellMouseEventArgs e)
        {
            // Each click sorts ascending by the clicked column, so clicking the same header a
            // second time does not reverse the order.
            grdNetworkItems.Sort(new BackwardCompatibilityRowComparer(SortOrder.Ascending, e.ColumnIndex));
        }

        private void btnConvertToFastMap_Click(object sender, EventArgs e)
        {
            // The second button, Cancel, is the default, so pressing Enter keeps the current mode.
            if (MessageBox.Show("Switching to Fast Map mode will not be reversible. Continue?", "Warning", MessageBoxButtons.OKCancel,
                    MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2) == DialogResult.OK)
            {
                m_bSwitchMode = true;
                // This gives the same result as the plain OK button; only the switch flag differs.
                DialogResult = DialogResult.OK;
                Close();
            }
        }

        private void btnConfirm_Click(object sender, EventArgs e)
        {
            DialogResult = DialogResult.OK;
            Close();
        }
    }
}
