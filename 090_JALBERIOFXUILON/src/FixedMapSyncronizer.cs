/*
 * Specializes the base synchronizer so that, of its four overridden steps, only CP
 * self-documentation does work, and it does so through the base implementation; the other three
 * overrides have empty bodies.
 */
using System.Windows.Forms;

using JALBERIO.Common.Network;
using JALBERIO.Common.UoM;

using JALBERIO.FX.Common;
using JALBERIO.FX.Profiles;
using JALBERIO.FX.Profiles.LON;


namespace JALBERIO.FX.UI.LON
{
    internal class FixedMapSyncronizer : Syncronizer
    {
        #region Methods

        #region Public
        /// <summary>
        /// Passes both profiles straight to the base constructor; this class keeps no state of its
        /// own.
        /// </summary>
        internal FixedMapSyncronizer(INetworkProfile oINetProfile, LONProfile oLONProfile) : base(oINetProfile, oLONProfile) { }
        public override void SyncronizeAppPoints() { }     
        public override void SyncronizeCPSelfDocs(MeasureSystem oMeasureSystem) 
        {
            // The measure system reaches the inherited logic unchanged.
            base.SyncronizeCPSelfDocs(oMeasureSystem);
        }

        public override void SyncronizeNVSelfDocs(MeasureSystem oMeasureSystem) { }
        public override void SyncronizeSystemLonVars() { }
        #endregion Public

        #endregion Methods
    }
}
