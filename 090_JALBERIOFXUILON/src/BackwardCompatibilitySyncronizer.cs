using JALBERIO.Common.Network;
using JALBERIO.Common.UoM;
using JALBERIO.FX.Profiles.LON;

namespace JALBERIO.FX.UI.LON
{
		/// <summary>
		/// Defines the syncronization algorithm for backward compatibility
		/// </summary>
	internal class BackwardCompatibilitySyncronizer : Syncronizer
	{
		/// <summary>
		/// Only application points are synchronized. CP and NV self docs and system LON variables
		/// are left as they are.
		/// </summary>
		internal BackwardCompatibilitySyncronizer(INetworkProfile oINetProfile, LONProfile oLONProfile)
			: base(oINetProfile, oLONProfile)
		{
		}

		public override void SyncronizeAppPoints()
		{
			base.SyncronizeAppPoints();
		}

		public override void SyncronizeCPSelfDocs(MeasureSystem oMeasureSystem)
		{
			// Backward compatibility not syncro Self Docs
		}

		public override void SyncronizeSystemLonVars()
		{
			// Backward compatibility not syncro system variables
		}

		public override void SyncronizeNVSelfDocs(MeasureSystem oMeasureSystem)
		{
			// Backward compatibility not syncro Self Docs
		}
	}
}
