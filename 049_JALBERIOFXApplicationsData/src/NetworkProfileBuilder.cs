/*
 * Builds the network profile of network items. A profile already exists after construction, so
 * items can be added at once; AddNetworkProfile swaps it for a fresh empty one. Each
 * AddNetworkItem call creates an item, sets its key, applies type overrides down through struct
 * fields, keeps a value only for permanent items, then sets the export index and canvas location
 * and adds the item to the profile. The LON, N2 and trends builders reach the result by querying
 * INetworkProfileBuilder and calling GetResult.
 */
using System;
using System.Collections.Generic;

using JALBERIO.Common.Types;
using JALBERIO.Common.Items;
using JALBERIO.Common.Network;
using JALBERIO.Common.Trends;
using JALBERIO.Common;
using JALBERIO.Common.Drawing;
using JALBERIO.Common.Application;
using JALBERIO.Utilities.Drawing;

using JALBERIO.FX.Common;

using JALBERIO.Common.Application.Data;


namespace JALBERIO.FX.Applications.Data
{
    public class NetworkProfileBuilder : UnknownBuilder, INetworkProfileBuilder
    {
        #region Constructors

        public NetworkProfileBuilder()
            : base()
        {
            pInitialize();
        }

        public NetworkProfileBuilder(ICompositeBuilder oCompositeBuilder)
            : base(oCompositeBuilder)
        {
            pInitialize();
        }

        private void pInitialize()
        {
            m_oProfileFactory = FactoryRepository.GetFactory<IProfileFactory>();
            m_oNetworkProfile = m_oProfileFactory.CreateNetworkProfile();
        }

        #endregion

        #region Attributes

        /// <summary>
        /// Reference to Profile Factory
        /// </summary>
        private IProfileFactory m_oProfileFactory;

        private INetworkProfile m_oNetworkProfile;

        #endregion

        #region Public Methods

        public void AddNetworkProfile()
        {
            // Discards every item added so far.
            m_oNetworkProfile = m_oProfileFactory.CreateNetworkProfile();
        }


        public void AddNetworkItem(string strKey, string strName, IType oType, Dictionary<string,IType> oDictTypeOverrides, eDirection Direction, bool bPermanent, IValue oValue, short nExportIndex, GraphicPoint oCanvasLocation)
        {
            // Permanent maps to permanent storage and anything else to volatile storage.
            eStorageType StorageType = bPermanent ? eStorageType.Permanent : eStorageType.Volatile;
            INetworkItem oNetworkItem = m_oProfileFactory.CreateNetworkItem(StorageType, strName, oType, Direction);
            oNetworkItem.Key = strKey;

            // A null dictionary skips overrides entirely, leaving TypeOverride as the factory set
            // it.
            if (oDictTypeOverrides != null)
            {
                pSetTypeOverride(oNetworkItem, oDictTypeOverrides);
            }

            // For volatile items oValue is ignored.
            if (bPermanent)
            {
                oNetworkItem.Value = oValue;
            }

            oNetworkItem.ExportIndex = nExportIndex;
            (oNetworkItem as ICanvasElement).Location = oCanvasLocation;
            m_oNetworkProfile.AddItem(oNetworkItem);
        }


        /// <returns>The network profile</returns>
        public INetworkProfile GetResult()
        {
            return m_oNetworkProfile;
        }
        #endregion

        /// <summary>
        /// Recurses into the fields of struct-typed items, so an override reaches only leaf items
        /// and is looked up by each leaf's own Key. A leaf with no entry gets null: for fields "A"
        /// and "B" with only "A" in the dictionary, B's override is null.
        /// </summary>
        private void pSetTypeOverride(INetworkItem oNetworkItem, Dictionary<string, IType> oDictTypeOverrides)
        {
            if (oNetworkItem.Type is IStructType)
            {
                foreach (IFieldItem oFieldItem in (oNetworkItem as IStructItem).Fields)
                {
                    pSetTypeOverride(oFieldItem as INetworkItem, oDictTypeOverrides);
                }
            }
            else
            {
                IType oTypeOverride = null;
                oDictTypeOverrides.TryGetValue(oNetworkItem.Key, out oTypeOverride);
                (oNetworkItem as IOverridableItem).TypeOverride = oTypeOverride;
            }
        }

    }
}
