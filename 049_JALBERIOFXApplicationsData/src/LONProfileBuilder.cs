/*
 * Builds a LON profile step by step from calls made by a reader of stored data. AddLONProfile must
 * run first, because AddFunctionalBlock and both AddLONItem overloads add into the profile it
 * creates. Functional blocks are indexed by their numeric key so that items can find their block
 * from a string key. Non-permanent items (NVs) are indexed by LON index so that AddLinkedNV can
 * later attach them to a tuning CP. The first AddLONItem overload reads direction, type and
 * permanence from an existing network item, found through a key retriever built on first use from
 * the composite's network profile builder.
 */
using System;
using System.Collections.Generic;
using JALBERIO.Common.Items;
using JALBERIO.Common.Application;
using JALBERIO.Common.Network.LON;
using JALBERIO.Common.Network;
using JALBERIO.FX.Common;
using JALBERIO.Common.Application.Data;
using JALBERIO.Common.Types;
using JALBERIO.Utilities.Drawing;

namespace JALBERIO.FX.Applications.Data
{
    /// <summary>
    /// Holds the profile under construction plus two lookup tables that let later calls refer back
    /// to earlier ones by key.
    /// </summary>
    public class LONProfileBuilder : UnknownBuilder, ILONProfileBuilder
    {
        #region Attributes

        /// <summary>
        /// Reference to LON Factory
        /// </summary>
        private ILONFactory m_oLONFactory;

        /// <summary>
        /// Stays null until AddLONProfile runs, so GetResult returns null before that call.
        /// </summary>
        private ILONProfile m_oLONProfile;

        /// <summary>
        /// Keyed by the numeric key given to AddFunctionalBlock; AddLONItem reaches it by parsing
        /// its string FB key, so "42" finds the block added with key 42.
        /// </summary>
        private Dictionary<Int64,ILONFunctionalBlock> m_oDictFuncBlock;

        /// <summary>
        /// Keyed by LONIndex; Dictionary.Add throws on a second NV with the same index.
        /// </summary>
        private Dictionary<int, ILONNetworkNV> m_oDictLONNetworkNVs;

        private IKeyRetriever m_oKeyRetriever;

        #endregion

        #region Constructors

        public LONProfileBuilder()
        {
            pInitialize();
        }

        public LONProfileBuilder(ICompositeBuilder oCompositeBuilder) : base(oCompositeBuilder)
        {
            pInitialize();
        }

        private void pInitialize()
        {
            m_oLONFactory = FactoryRepository.GetFactory<ILONFactory>();
            m_oDictFuncBlock = new Dictionary<Int64,ILONFunctionalBlock>();
            m_oDictLONNetworkNVs = new Dictionary<int,ILONNetworkNV>();
        }

        #endregion

        #region Private Properties

        /// <summary>
        /// Created on first access only; the network profile is loaded into it just when the
        /// composite answers INetworkProfileBuilder, otherwise the retriever stays empty.
        /// </summary>
        private IKeyRetriever KeyRetriever
        {
            get
            {
                if (m_oKeyRetriever == null)
                {
                    m_oKeyRetriever = new KeyRetriever();
                    IUnknownBuilder oUnknownBuilder = this;
                    INetworkProfileBuilder oNetworkProfileBuilder = oUnknownBuilder.QueryInterface<INetworkProfileBuilder>();
                    if (oNetworkProfileBuilder != null)
                    {
                        INetworkProfile oNetworkProfile = oNetworkProfileBuilder.GetResult();
                        m_oKeyRetriever.LoadNetworkProfile(oNetworkProfile);
                    }
                }
                return m_oKeyRetriever;
            }
        }
        #endregion

        #region Public Methods

        /// <summary>
        /// A duplicate key makes Dictionary.Add throw before the block reaches the profile's list.
        /// </summary>
        public void AddFunctionalBlock(Int64 nKey, string strName)
        {
            ILONFunctionalBlock oFunctionalBlock = m_oLONFactory.CreateFunctionalBlock(nKey, strName);
            m_oDictFuncBlock.Add(nKey, oFunctionalBlock);
            m_oLONProfile.FunctionalBlocks.Add(oFunctionalBlock);
        }


        /// <summary>
        /// Direction, type and permanence all come from the application item found by
        /// strNetworkItemKey, which also becomes the linked network item when it is an
        /// INetworkItem.
        /// </summary>
        public IHandle<ILONNetworkItem> AddLONItem(string strName, int nLONIndex,
                                string strFBKey, string strSelfDoc,
                                string strRawValue,   string strNetworkItemKey)
        {
            ILONFunctionalBlock oFunctionalBlock = null;
            Int64 nFBKey;
            // An empty FB key leaves the item without a block; a non-empty one must parse as Int64
            // and must have been added by AddFunctionalBlock, or the dictionary lookup throws
            // KeyNotFoundException.
            if (!string.IsNullOrEmpty(strFBKey))
            {
                nFBKey = Convert.ToInt64(strFBKey);
                oFunctionalBlock = m_oDictFuncBlock[nFBKey];
            }

            IApplicationItem oItem = KeyRetriever.GetItem(strNetworkItemKey);
            INetworkItem oLinkedNetworkItem = oItem as INetworkItem;
            // Permanence decides both the storage list and whether the item is indexed for
            // AddLinkedNV.
            bool bPermanent = oItem.IsPermanent;

            // Create the item itself
            ILONNetworkItem oLONItem = m_oLONFactory.CreateLONNetworkItem(
                                                    strName, nLONIndex,
                                                    strSelfDoc, oFunctionalBlock,
                                                    false, bPermanent,
                                                    oItem.Direction, oItem.Type, strRawValue, oLinkedNetworkItem); 

       

            // Permanent items go to the CP list through an as-cast; the others go to the NV list
            // and into the LON index table.
            if (bPermanent)
            {
                // Fill with known data
                m_oLONProfile.CPItems.Add(oLONItem as ILONNetworkCP);
            }
            else
            {
                // Fill with unknown data
                ILONNetworkNV oLONNetworkNV = oLONItem as ILONNetworkNV;
                m_oLONProfile.NVItems.Add(oLONNetworkNV);
                // Without this entry AddLinkedNV cannot find the NV by its LON index.
                m_oDictLONNetworkNVs.Add(oLONNetworkNV.LONIndex, oLONNetworkNV);
            }
            

            // Only this overload marks the item as on the network; the other overload leaves the
            // flag as the factory set it.
            oLONItem.OnTheNetwork = true;

            return new Handle<ILONNetworkItem>() {BoxedObject = oLONItem};
        }



        /// <summary>
        /// Takes system flag, direction, permanence and type from the caller, links no network item
        /// and does not use the key retriever.
        /// </summary>
        public IHandle<ILONNetworkItem> AddLONItem(string strName, int nLONIndex,
                                string strFBKey, string strSelfDoc,
                                string strRawValue, bool bIsSystem, eDirection Direction, bool bPermanent, IType oType)
        {
            ILONFunctionalBlock oFunctionalBlock = null;
            Int64 nFBKey;
            if (!string.IsNullOrEmpty(strFBKey))
            {
                nFBKey = Convert.ToInt64(strFBKey);
                oFunctionalBlock = m_oDictFuncBlock[nFBKey];
            }

            INetworkItem oLinkedNetworkItem = null;

            // Create the item itself
            ILONNetworkItem oLONItem = m_oLONFactory.CreateLONNetworkItem(
                                                    strName, nLONIndex,
                                                    strSelfDoc, oFunctionalBlock,
                                                    bIsSystem, bPermanent,
                                                    Direction, oType, strRawValue, oLinkedNetworkItem);



            if (bPermanent)
            {
                // Fill with known data
                m_oLONProfile.CPItems.Add(oLONItem as ILONNetworkCP);
            }
            else
            {
                // Fill with unknown data
                ILONNetworkNV oLONNetworkNV = oLONItem as ILONNetworkNV;
                m_oLONProfile.NVItems.Add(oLONNetworkNV);
                m_oDictLONNetworkNVs.Add(oLONNetworkNV.LONIndex, oLONNetworkNV);
            }

            return new Handle<ILONNetworkItem>() { BoxedObject = oLONItem };
        }


        /// <summary>
        /// The handle must come from this builder's AddLONItem, since it is cast to the private
        /// Handle, and its item must be a tuning CP; nLONIndex must belong to a non-permanent item
        /// added earlier.
        /// </summary>
        public void AddLinkedNV(IHandle<ILONNetworkItem> oHandleLONItem, int nLONIndex)
        {
            ILONNetworkItem oLONItem = (oHandleLONItem as Handle<ILONNetworkItem>).BoxedObject;
            ILONTuningCP oTuningCP = oLONItem as ILONTuningCP;
            ILONNetworkNV oLONNetworkNV = m_oDictLONNetworkNVs[nLONIndex];
            oTuningCP.LinkedItems.Add(oLONNetworkNV);
        }



        /// <summary>
        /// Replaces any previous profile, but the block and NV tables are not cleared, so keys from
        /// an earlier profile still block reuse.
        /// </summary>
        public void AddLONProfile(string strMasterDeviceID, string strProgramID, string strSelfDoc, eLONPluginMode LONPluginMode, string strUserCPFile, string strLocation)
        {
            m_oLONProfile = m_oLONFactory.CreateLONProfile(strMasterDeviceID, strProgramID, strSelfDoc, LONPluginMode, strUserCPFile, strLocation);
        }

        /// <returns>LON Profile</returns>
        public ILONProfile GetResult()
        {
            return m_oLONProfile;
        } 

        #endregion

        #region Handle

        /// <summary>
        /// A plain box that lets the builder hand out items and get them back in later calls.
        /// </summary>
        private class Handle<T> : IHandle<T> where T : class
        {
            #region Attributes

            private T m_oBoxedObject = null;
            #endregion

            #region Public Properties

            public T BoxedObject
            {
                get { return m_oBoxedObject; }
                set { m_oBoxedObject = value; }
            }
            #endregion
        }

        #endregion
    }
}
