/*
 * Builds LON network variable objects from a BelraVexNetworkVariable description and leaves value
 * reads and writes to the ValueProviderBasedNetworkItem base and its IValueProvider. The
 * constructor passes the name, type index, length, id and class to the base, keeps the direction,
 * configuration flag and self-documentation, and builds the variable's configuration-property
 * collection. Each CP in that collection gets this variable added to its own NV list, which links
 * the two both ways. The output subclass only adds the ILonNVO contract.
 */
using System;


using JALBERIO.Network;
using WelviLia;
using System.Runtime.InteropServices;

namespace JALBERIO.Network.LON.LoomWrapper
{
    //--------------------------------------------------------------------------
    //
    internal class ValueProviderBasedLoomLonNV :
        ValueProviderBasedNetworkItem,
        ILonNV
    {
        /// <summary>
        /// True when the variable's direction is input, false for any other direction.
        /// </summary>
        private bool _direction;
        private bool _isConfiguration;
        private string _selfDoc;
        private ILonCPs _cps;

        //----------------------------------------------------------------------
        public ValueProviderBasedLoomLonNV(IValueProvider dataProvider,
                                       BelraVexNetworkVariable netVar,
                                       int measurementSystemIndex, string programID)
            : base(dataProvider,
                  netVar.Name,
                  netVar.typeIndex,
                  netVar.length,
                  netVar.id,
                  (int)netVar.classId,
                  false,
                  measurementSystemIndex)
        {
            _direction = (netVar.direction == eBelraVexNvDirection.EnumBelraVexNvDirection_Input);
            _isConfiguration = netVar.isConfiguration;
            _selfDoc = netVar.selfDoc;
            // Runs last, after the other fields are set, because it hands this partly built object
            // to each CP.
            _cps = fillCPsCollection(dataProvider, netVar, measurementSystemIndex, programID, netVar.lonIndex);
        }

        //----------------------------------------------------------------------
        public bool Direction
        {
            get { return _direction; }
        }

        //----------------------------------------------------------------------
        public bool IsConfiguration
        {
            get { return _isConfiguration; }
        }

        //----------------------------------------------------------------------
        public string SelfDoc
        {
            get { return _selfDoc; }
        }

        //----------------------------------------------------------------------
        public ILonCPs CPs
        {
            get { return _cps; }
        }

        //----------------------------------------------------------------------
        private ILonCPs fillCPsCollection(IValueProvider dataProvider, BelraVexNetworkVariable netVar, int measurementSystemIndex, string programID, int nvLonIndex)
        {
            ILonCPs result;
            BelraVexConfigurations cfg = netVar.configurations;

            // The single configurations object is wrapped in a one-element array; the NV's LON
            // index and type index tie the CPs to this variable.
            result = new ValueProviderBasedLoomLonCPs(dataProvider, new BelraVexConfigurations[]{cfg}, programID, measurementSystemIndex,
                                                      nvLonIndex, netVar.typeIndex);

            // Back-link: each CP's NV collection is cast with as to ValueProviderBasedLonNVs so
            // that this variable can be added to it.
            foreach (ValueProviderBasedLonCP cp in result)
                (cp.NVs as ValueProviderBasedLonNVs).Add(this);

            // Releases the runtime-callable wrapper's reference to cfg once the CPs are built;
            // objects that are not COM objects are left alone.
            if (Marshal.IsComObject(cfg)) Marshal.ReleaseComObject(cfg);
            return result;
        }

        /// <summary>
        /// Builds the item's type as an NV field with TypeIndex and the raw data length held by the
        /// base.
        /// </summary>
        protected override IJCIType createType()
        {
            // applicable for bool only
            return new NLXType(NLX.Converter.FieldType.Nv, TypeIndex, null, 0, _rawDataLength);
        }

    }


    //--------------------------------------------------------------------------
    /// Loom implementation for a NetworkVariable of type output.
    /// LON: An Output is an Output is an Output -
    ///      an Output may be a Data item or a Configuration item.
    internal class ValueProviderBasedLonNVO : ValueProviderBasedLoomLonNV,
                                              ILonNVO
    {
        //----------------------------------------------------------------------
        public ValueProviderBasedLonNVO(IValueProvider dataProvider,
                                    BelraVexNetworkVariable netVar,
                                    int measurementSystemIndex, string programID)
            : base(dataProvider, netVar, measurementSystemIndex, programID)
        {
        }
    }

}
