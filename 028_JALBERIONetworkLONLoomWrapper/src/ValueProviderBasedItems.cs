/*
 * Wraps device network variables and configuration properties as items whose values always pass
 * through an IValueProvider. A profile walks the device's NVs, creates NVI or NVO items for them
 * and gathers their CPs. Each item gets its type lazily from the catalog, and structured types
 * expose one field item per top-level field. A field never stores data: reading takes the root
 * item's whole value and extracts the field, while writing reads the root, changes the field and
 * writes the whole value back.
 */
using System;
using System.Collections;
using JALBERIO.Network;
using WelviLia;

namespace JALBERIO.Network.LON.LoomWrapper
{
    //--------------------------------------------------------------------------
    /// <summary>
    /// A network item whose value is read and written through a value provider (the engine's, so
    /// every network access runs on the client's thread). Its type comes from the catalog.
    /// </summary>
    internal abstract class ValueProviderBasedNetworkItem : ILoomNetworkItem
    {
        /// <summary>
        /// All value access goes through this provider; the item itself holds no value.
        /// </summary>
        private IValueProvider _dataProvider;
        private string _name;
        private int _typeIndex;
        /// <summary>
        /// Byte length of the raw value, handed to the catalog type.
        /// </summary>
        protected int _rawDataLength;
        private int _uniqueID;
        private int _classID;
        private bool _bConfigProperty;
        protected int _measurementSystemIndex;
        private IJCIType _varType;

        protected ValueProviderBasedNetworkItem(IValueProvider dataProvider, string name, int typeIndex,
            int rawDataLength, int uniqueID, int classID, bool bConfigProperty, int measurementSystemIndex)
        {
            _dataProvider = dataProvider;
            _name = name;
            _typeIndex = typeIndex;
            _rawDataLength = rawDataLength;
            _uniqueID = uniqueID;
            _classID = classID;
            _bConfigProperty = bConfigProperty;
            _measurementSystemIndex = measurementSystemIndex;
        }

        /// <summary>
        /// Base type lookup: a configuration property is typed as CpT and anything else as Nv. It
        /// passes null and 0 where the CP override passes its program ID and type scope.
        /// </summary>
        protected virtual IJCIType createType()
        {
            return new NLXType(_bConfigProperty ? NLX.Converter.FieldType.CpT : NLX.Converter.FieldType.Nv,
                TypeIndex, null, 0, _rawDataLength);
        }

        public int uniqueID { get { return _uniqueID; } }
        public int classID { get { return _classID; } }
        public int TypeIndex { get { return _typeIndex; } }

        public IJCIValue Value
        {
            // Each read and write is a provider call. Nothing is cached here, so two reads may
            // return different values.
            get { return _dataProvider.getBaseItemValue(this); }
            set { _dataProvider.setBaseItemValue(this, value); }
        }

        public IJCIType VarType
        {
            get
            {
                // The type is built on first use and kept, so later reads reuse the same object.
                if (_varType == null)
                    _varType = createType();
                return _varType;
            }
        }

        public bool IsStructured
        {
            // Goes through VarType, so asking whether an item is structured triggers the catalog
            // lookup.
            get { return VarType.category == TypeCategory.STRUCT; }
        }

        public string Name
        {
            get { return _name; }
            // The name comes from the device and is fixed; any assignment throws.
            set { throw new Exception("this item is bound to a physical device and its name cannot be changed"); }
        }

        public IFieldItems Fields
        {
            // A new field collection is built on each read; non-structured items give null.
            get { return IsStructured ? new ValueProviderBasedFieldItems(this) : null; }
        }
    }

    //--------------------------------------------------------------------------
    /// <summary>
    /// One field of a structured item: read and written as the whole item through the provider.
    /// </summary>
    internal class ValueProviderBasedFieldItem : ILoomFieldItem
    {
        private ValueProviderBasedNetworkItem _rootItem;
        /// <summary>
        /// Path of field positions within the root value. ValueProviderBasedFieldItems makes
        /// one-element paths, such as {2} for the third field.
        /// </summary>
        private int[] _indexes;
        private IJCIType _type;

        public ValueProviderBasedFieldItem(ValueProviderBasedNetworkItem rootItem, int[] indexes)
        {
            _rootItem = rootItem;
            _indexes = indexes;
        }

        public IJCIValue GetFieldValue(IValueProvider dataProvider)
        {
            // Reads the whole root value and extracts the field from its raw bytes. The provider
            // passed in is used instead of the one the root item holds.
            return new NLXFieldValue((NLXType)_rootItem.VarType, _indexes, dataProvider.getBaseItemValue(_rootItem).rawData);
        }

        public void SetFieldValue(IJCIValue value, IValueProvider dataProvider)
        {
            // Read-modify-write: the whole root value is fetched, the field is changed in it, and
            // the whole value is stored back. Other fields therefore keep the values just read.
            NLXValue root = (NLXValue)dataProvider.getBaseItemValue(_rootItem);
            root.setFieldValue(_indexes, value);
            dataProvider.setBaseItemValue(_rootItem, root);
        }

        public IJCIValue Value
        {
            // Same as GetFieldValue, but through the root item's own provider. A null root value
            // gives null.
            get { return _rootItem.Value == null ? null : new NLXFieldValue((NLXType)_rootItem.VarType, _indexes, _rootItem.Value.rawData); }
            set { NLXValue root = (NLXValue)_rootItem.Value; root.setFieldValue(_indexes, value); _rootItem.Value = root; }
        }

        public IJCIType VarType
        {
            get
            {
                // Field type derived from the root type and the index path, built once and cached.
                if (_type == null)
                    _type = new NLXFieldType((NLXType)_rootItem.VarType, _indexes);
                return _type;
            }
        }

        public bool IsStructured { get { return false; } }
        public IFieldItems Fields { get { return null; } }

        public string Name
        {
            // The name is looked up through the root type's field at this path on every read.
            get { return ((NLXType)_rootItem.VarType)._nlxSynchroValue.getNLXField(_indexes).Name; }
            set { throw new Exception("this item is bound to a physical device and its name cannot be changed"); }
        }
    }

    //--------------------------------------------------------------------------
    internal class ValueProviderBasedFieldItems : IFieldItems
    {
        private IFieldItem[] _items;

        public ValueProviderBasedFieldItems(ValueProviderBasedNetworkItem rootItem)
        {
            // One field item per top-level field of the root type; nested fields are not expanded
            // here.
            NLX.Converter.StructuredValues fields = ((NLXType)rootItem.VarType)._nlxSynchroValue._nlxValue;
            _items = new IFieldItem[fields.Count];
            for (int i = 0; i < _items.Length; i++)
                _items[i] = new ValueProviderBasedFieldItem(rootItem, new int[] { i });
        }

        public int Count { get { return _items.Length; } }
        public IFieldItem this[int index] { get { return _items[index]; } }
        public IEnumerator GetEnumerator() { return _items.GetEnumerator(); }
    }

    //--------------------------------------------------------------------------
    /// <summary>
    /// A configuration property; its type may depend on the NV it applies to.
    /// </summary>
    internal class ValueProviderBasedLonCP : ValueProviderBasedNetworkItem, ILonCP
    {
        private string _programID;
        private int _typeScope;
        private int _nvLonIndex;
        private int _nvTypeIndex;
        /// <summary>
        /// Starts empty. Add skips NVs already present.
        /// </summary>
        private ValueProviderBasedLonNVs _nvs = new ValueProviderBasedLonNVs();

        public ValueProviderBasedLonCP(IValueProvider dataProvider, BelraVexConfiguration conf, string programID,
            int measurementSystemIndex, int nvLonIndex, int nvTypeIndex)
            : base(dataProvider, conf.Name, conf.typeIndex, conf.lengthValue, conf.id, (int)conf.classId, true, measurementSystemIndex)
        {
            _programID = programID;
            _typeScope = conf.typeScope;
            _nvLonIndex = nvLonIndex;
            _nvTypeIndex = nvTypeIndex;
        }

        /// <summary>
        /// Unlike the base lookup, this passes the program ID, type scope and the NV's index and
        /// type. A CP's type can therefore resolve differently for the NV it applies to.
        /// </summary>
        protected override IJCIType createType()
        {
            return new NLXType(NLX.Converter.FieldType.CpT, TypeIndex, _programID, _typeScope, _rawDataLength, _nvLonIndex, _nvTypeIndex);
        }

        public ILonNVs NVs { get { return _nvs; } }
    }

    //--------------------------------------------------------------------------
    internal class ValueProviderBasedLonNVs : ILonNVs
    {
        private ArrayList _nvs = new ArrayList();

        internal void Add(ILonNV nv)
        {
            // Duplicates are dropped through Contains, which compares with Equals; insertion order
            // is kept.
            if (!_nvs.Contains(nv))
                _nvs.Add(nv);
        }

        /// <summary>
        /// Merges another list through the single-item Add, so the same duplicate rule applies.
        /// </summary>
        internal void Add(ValueProviderBasedLonNVs nvs)
        {
            foreach (ILonNV nv in nvs)
                Add(nv);
        }

        public int Count { get { return _nvs.Count; } }
        public ILonNV this[int index] { get { return (ILonNV)_nvs[index]; } }
        public IEnumerator GetEnumerator() { return _nvs.GetEnumerator(); }
    }

    //--------------------------------------------------------------------------
    /// <summary>
    /// The profile of a device as its NVs and CPs, each read and written through the provider.
    /// </summary>
    internal class ValueProviderBasedLonProfile : ILonProfile
    {
        private string _programID;
        private ValueProviderBasedLonNVs _nvs = new ValueProviderBasedLonNVs();
        private ValueProviderBasedLoomLonCPs _cps = new ValueProviderBasedLoomLonCPs();

        public ValueProviderBasedLonProfile(IValueProvider dataProvider, LoomNetworkDevice device, bool bulkMode)
        {
            BelraVexDevice dev = device.safeGetLoomDevice();
            _programID = dev.programId;
            BelraVexNetworkVariables netVars = dev.networkVariables;
            // The server collection is 1-based, so items run from 1 to count.
            for (int i = 1; i <= netVars.count; i++)
            {
                BelraVexNetworkVariable netVar = netVars[i];
                ValueProviderBasedLoomLonNV nv;
                // Input-direction variables become NVIs; every other direction becomes an NVO.
                if (netVar.direction == eBelraVexNvDirection.eNVdirIn)
                    nv = new ValueProviderBasedLonNVI(dataProvider, netVar, device.MeasurementSystemIndex, _programID);
                else
                    nv = new ValueProviderBasedLonNVO(dataProvider, netVar, device.MeasurementSystemIndex, _programID);
                _nvs.Add(nv);
                // Each NV's CPs are gathered into the profile-wide CP list as the NVs are built.
                foreach (ValueProviderBasedLonCP cp in nv.CPs)
                    _cps.Add(cp);
            }
        }

        public string ProgramID { get { return _programID; } }
        public ILonNVs NVs { get { return _nvs; } }
        public ILonCPs CPs { get { return _cps; } }
    }
}
