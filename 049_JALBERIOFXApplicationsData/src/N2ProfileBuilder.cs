/*
 * Builds an N2 FX profile: AddN2Profile creates it, AddN2Region fetches one of its regions by N2
 * type and returns it in a Handle, and AddN2Point and AddCustomPoint add points that are linked to
 * network items. Network items are resolved by key through a retriever created on first use from
 * the composite's network profile builder, if one is present. Every point created here is flagged
 * as on the network. The region and point calls need AddN2Profile to have run first.
 */
using System;

using JALBERIO.Common.Types;
using JALBERIO.Common.Network;
using JALBERIO.Common.Network.N2;
using JALBERIO.Common.Items;
using JALBERIO.Utilities.DesignByContract;
using JALBERIO.Common.Application;
using JALBERIO.Common.Application.Data;
using JALBERIO.FX.Common;
using JALBERIO.Utilities.Drawing;


namespace JALBERIO.FX.Applications.Data
{
    public class N2ProfileBuilder : UnknownBuilder, IN2ProfileBuilder
    {
        #region Constructors
        public N2ProfileBuilder()
            : base()
        {
            pInitialize();
        }

        public N2ProfileBuilder(ICompositeBuilder oCompositeBuilder)
            : base(oCompositeBuilder)
        {
            pInitialize();
        }
        
        private void pInitialize()
        {
            // Creates the N2 Factory
            m_oN2Factory = FactoryRepository.GetFactory<IN2Factory>();
        }

        #endregion

        #region Attributes

        private IN2Factory m_oN2Factory;
        /// <summary>
        /// Null until AddN2Profile runs, so AddN2Region and AddCustomPoint depend on that call.
        /// </summary>
        private IN2FXProfile m_oN2Profile;


        private IKeyRetriever m_oKeyRetriever;

        #endregion

        #region Private Properties

        /// <summary>
        /// Built once; the network profile is loaded only when the composite answers
        /// INetworkProfileBuilder.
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
        /// The handle must come from AddN2Region. A key that resolves to no item makes the method
        /// return without adding a point.
        /// </summary>
        public void AddN2Point(IHandle<IN2Region> oHandleRegion, string strPointID, string strLinkedNetworkItemKey, string strLongName, string strShortName)
        {
            IN2Region oN2Region = (oHandleRegion as Handle<IN2Region>).BoxedObject;
            IApplicationItem oItem = KeyRetriever.GetItem(strLinkedNetworkItemKey);
            if (oItem == null)
                return;

            INetworkItem oLinkdeNetworkItem = oItem as INetworkItem;
            // The point ID must fit an unsigned 16-bit value: "300" gives 300, while "70000"
            // throws OverflowException.
            ushort nPointID = Convert.ToUInt16(strPointID);
            IN2Point oN2Point = m_oN2Factory.CreateN2Point(oN2Region, strLongName, strShortName, nPointID, oLinkdeNetworkItem);
            oN2Point.OnTheNetwork = true;
            oN2Region.AddPoint(oN2Point);
        }

        public void AddN2Profile()
        {
            m_oN2Profile = m_oN2Factory.CreateN2FxProfile();
        }

        /// <summary>
        /// Returns a region that the profile already holds for this type, rather than creating one.
        /// </summary>
        public IHandle<IN2Region> AddN2Region(eN2Type eN2Region)
        {
            IN2Region oN2Region = m_oN2Profile.GetN2Region(eN2Region);
            return new Handle<IN2Region>() { BoxedObject = oN2Region };
        }


        /// <summary>
        /// The resolved item is handed to the factory as an INetworkItem; the record ID and network
        /// flag are set after creation, before the point joins the profile's custom list.
        /// </summary>
        public void AddCustomPoint(string strRecordID, string strLinkedNetworkItemKey)
        {
            IApplicationItem oItem = KeyRetriever.GetItem(strLinkedNetworkItemKey);
            INetworkItem oNetworkItem = oItem as INetworkItem;
            ICustomPoint oCustomPoint = m_oN2Factory.CreateCustomPoint(oNetworkItem);
            oCustomPoint.RecordID = strRecordID;
            oCustomPoint.OnTheNetwork = true;

            m_oN2Profile.CustomPoints.Add(oCustomPoint);
        }







        /// <returns>The network profile</returns>
        public IN2Profile GetResult()
        {
            // Hands back the FX profile through its IN2Profile interface.
            return m_oN2Profile;
        }
        #endregion

        #region Handle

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
