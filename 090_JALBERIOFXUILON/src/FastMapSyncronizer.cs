/*
 * Synchronizes a LON profile with the network profile in FastMap mode by sending each
 * synchronization step straight to the base Syncronizer. So application points,
 * configuration-property and network-variable self-documentation, and system LON variables all go
 * through the base behaviour unchanged.
 */
using JALBERIO.Common.Items;
using JALBERIO.Common.Utilities;
using JALBERIO.Common.UoM;
using JALBERIO.Common.Network;
using JALBERIO.Common.Network.LON;

using JALBERIO.FX.Profiles.LON;

namespace JALBERIO.FX.UI.LON
{
    internal class FastMapSyncronizer : Syncronizer
    {
		internal FastMapSyncronizer(INetworkProfile oINetProfile, LONProfile oLONProfile)
			: base(oINetProfile, oLONProfile)
		{
		}

        public override void SyncronizeAppPoints()
        {
            base.SyncronizeAppPoints();
        }

        public override void SyncronizeCPSelfDocs(MeasureSystem oMeasureSystem)
        {
            base.SyncronizeCPSelfDocs(oMeasureSystem);
        }

        public override void SyncronizeSystemLonVars()
        {
            base.SyncronizeSystemLonVars();
        }

        public override void SyncronizeNVSelfDocs(MeasureSystem oMeasureSystem)
        {
            base.SyncronizeNVSelfDocs(oMeasureSystem);
        }
    }
}
