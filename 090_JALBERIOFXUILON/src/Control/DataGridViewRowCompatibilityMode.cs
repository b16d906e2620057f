/*
 * A grid row for the legacy network mode, reusing the FastMap row with changes to some columns.
 * The base constructor calls these virtual overrides while it builds the row. The functional-block
 * and FB-index builders add no cell, so the later columns move up and match
 * EnumBackwardCompColType. The on-the-network, LON-name, receive-heartbeat and LON-index cells are
 * built by the base and then passed to pDisableCell by their position.
 */
using System.Collections.Generic;
using System.Windows.Forms;

using JALBERIO.FX.Profiles.LON;
using JALBERIO.Common.UoM;
using JALBERIO.Common.Items;
using JALBERIO.Common.Utilities;
using JALBERIO.Common.Types;
using JALBERIO.Common.Network.LON;


namespace JALBERIO.FX.UI.LON.Control
{
    using LON = JALBERIO.FX.Profiles.LON;

    /// <summary>
    /// Represents the DataGridViewRow for Legacy network.
    /// </summary>
    public class DataGridViewRowCompatibilityMode : DataGridViewRowFastMap
    {

        public DataGridViewRowCompatibilityMode(LONProfile profile, ILONNetworkItem lonItem, MeasureSystem measureSystem)
            : base(profile, lonItem, measureSystem)
		{
		}

        public DataGridViewRowCompatibilityMode(LONProfile profile, INetworkItem item, MeasureSystem measureSystem)
            : base(profile, item, measureSystem)
		{
		}

        protected override void pCreateFunctionalBlockCell(LONNetworkItem lonItem, LONProfile profile)
		{
			// No Functional Blocks
		}

        protected override void pCreateFBIndexCell()
		{
			// No Functional Blocks
		}

        protected override void pCreateOnTheNetworkCell(LONNetworkItem lonItem)
        {
            base.pCreateOnTheNetworkCell(lonItem);
            // Position 4 holds the on-the-network cell, because the common cells fill positions 0
            // to 3 first.
            pDisableCell(this.Cells[4]);       
		}

        protected override void pCreateSendOnDeltaCell(LONNetworkItem lonItem, INetworkItem networkItem, LONProfile profile)
		{
            // Always a read-only text cell. For outputs bound to a LON item, it shows the name of
            // the change-of-value tuning point linked to the item's LONIndex. The break only
            // leaves the inner loop, so if several COV tunings link the item, the last one's name
            // stays.
            DataGridViewTextBoxCell cell = new DataGridViewTextBoxCell();
            this.Cells.Add(cell);
            cell.Value = "";
            cell.ReadOnly = true;
            pDisableCell(cell);

			if (pGetItemDirection() == eDirection.Input)
				return;

			if (lonItem == null)
				return;

			List<LONNetworkTuningCP> tunings = m_oLONProfile.GetLONNetworkTuningCPList();
			for (int i = 0; i < tunings.Count; i++)
			{
                if (LON.Utility.IsCOV(tunings[i]))
				{
					for (int j = 0; j < tunings[i].LinkedItem.Count; j++)
					{
						if (lonItem.LONIndex == ((LONNetworkItem)tunings[i].LinkedItem[j]).LONIndex)
						{
							cell.Value = tunings[i].Name;
							break;
						}
					}
				}
			}
		}

        protected override void pCreateLONNameCell(LONNetworkItem lonItem, LONProfile profile)
        {
            base.pCreateLONNameCell(lonItem, profile);
            pDisableCell(this.Cells[5]);
        }

        protected override void pCreateLonIndex(LONNetworkItem lonItem, LONProfile profile)
        {
            base.pCreateLonIndex(lonItem, profile);
            pDisableCell(this.Cells[8]);
        }

        protected override void pCreateReceiveHeartBeatCell(LONNetworkItem lonItem, INetworkItem networkItem)
        {
            base.pCreateReceiveHeartBeatCell(lonItem, networkItem);
            pDisableCell(this.Cells[7]);
        }
    }
}
