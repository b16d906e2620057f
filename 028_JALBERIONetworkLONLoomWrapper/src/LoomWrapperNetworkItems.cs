using System;
using System.Collections.Generic;
using System.Diagnostics;
using JALBERIO.Network;
using WelviLia;
using static NLX.Converter;

namespace JALBERIO.Network.LON.LoomWrapper
{
    /// <summary>
    /// implements a generic JALBERIO IValue with the LOOM info contained in a BelraVexNetworkVariable
    /// @designPattern Adapter ({IValue Interface, BelraVexNetworkVariable Class})
    /// </summary>
    internal class NetworkNLXValue : IJCIValue
    {
        /// <summary>
        /// Holds no value of its own: every read goes back to the container item, so the text and
        /// details it reports track the item's current network data.
        /// </summary>
        private LoomNetworkItem _containerItem;
        /// <summary>
        /// Passed unchanged to the container's field lookups; the details lookup treats -1 as a
        /// request for item-level rows only.
        /// </summary>
        private int _fieldIndex; // 0 for primitive value -1 for structured value

        private int _units = 0;

        public NetworkNLXValue(LoomNetworkItem networkItem, int fieldIndex)
        {
            _containerItem = networkItem;
            _fieldIndex = fieldIndex;
        }

        #region INetworkValue Members

        public int fieldsCount
        {
            get { 
                throw new Exception("TO BE REMOVED");
            }
        }

        public IJCIValue getField(int index)
        {
            throw new Exception("CLASS TO BE REMOVED");
        }

        public double ToNumeric()
        {
            throw new Exception("TO BE DONE");
        }
        #endregion

        #region IValue Members

        public IJCIType VarType
        {
            get { return _containerItem.VarType; }
        }

        #endregion

        #region additional (not IValue) methods and properies

        public override string ToString()
        {
            // Goes through friendlyGetFieldValue, so every call re-reads the raw bytes from the
            // network before formatting.
            StructuredValue val = _containerItem.friendlyGetFieldValue(_fieldIndex);
            return val.ToString();
        }

        /// <summary>
        /// gets an array containing details: name, min, max, UM, etc.
        /// </summary>
        public string[,] Details
        {
            // Also refreshes from the network, so each access costs one read.
            get { return _containerItem.friendlyGetFieldDetails(_fieldIndex); }
        }

        public byte[] rawData
        {
            // Always reads live from the network, never from the cached converter value.
            get { return _containerItem.friendlyGetNetworkItemBytes(true); }
        }

        public int Units
        {
            get { return _units; }
            set { _units = value; }
        }
        #endregion
    }//end NetworkNLXValue class

    /// <summary>
    /// implements IFieldItem for LOOM item fields
    /// @designPattern Adapter ({IFieldItem, BelraVexNetworkVariable|BelraVexConfiguration})
    /// </summary>
    internal class LoomStructFieldItem : IFieldItem
    {
        private LoomNetworkItem _rootItem;
        private int[] _indexes;
        private IJCIType _type;

        /// <summary>
        /// Indexes is the field path within the root item's type; the single-argument constructor
        /// passes null for the root item itself.
        /// </summary>
        public LoomStructFieldItem(LoomNetworkItem rootItem, int[] indexes)
        {
            _rootItem = rootItem;
            _indexes = indexes;
        }//end LoomStructFieldItem()

        public LoomStructFieldItem(LoomNetworkItem rootItem)
            : this(rootItem, null) { }

        #region IFieldItem Members
        //methods in this section should actually returns atomic single valued fields:

        public bool IsStructured
        {
            get { return false; }
        }

        public IJCIValue Value
        {
            get {
                // Reads the root item's raw bytes from the network each time, then decodes the
                // field selected by the indexes.
                byte[] rawData = _rootItem.Value.rawData;
                return new NLXFieldValue((NLXType)_rootItem.VarType, _indexes, rawData);
            }
            set { throw new Exception("TO BE IMPLEMTED"); }
        }

        public IFieldItems Fields
        {
            get {
                throw new Exception("TO BE REMOVED");
            }
        }
                 
        #endregion

        #region IBaseItem Members

        public IJCIType VarType
        {
            get
            {
                // Built lazily and cached; the root item's type is itself cached, so this stays
                // stable for the life of the field item.
                if (_type == null)
                    _type = new NLXFieldType((NLXType) _rootItem.VarType, _indexes);
                return _type;
            }
        }

        public string Name
        {
            get
            {
                return "LoomStructFieldItem field name TBD";
             }
            set
            {
                throw new Exception("this item is a LoomStructFieldItem bound to a physical device and its name cannot be changed");
            }
        }
        #endregion
    }//end LoomStructFieldItem class

  
    /// <summary>
    /// implements a collection of fields from a LOOM object
    /// @designPattern Decorator ({IFieldsCollection Interface}, {LoomNetworkItem})
    /// </summary>
    internal class LoomStructFieldsCollection : IFieldItems
    {
        /// <summary>
        /// Field items are created on demand from the container rather than stored, so the
        /// collection holds only the owner and a count.
        /// </summary>
        private LoomNetworkItem _containerItem;
        private int _fieldCount;

        public LoomStructFieldsCollection(LoomNetworkItem networkItem, int fieldCount)
        {
            _containerItem = networkItem;
            _fieldCount = fieldCount;
        }

        #region IFieldItems Members

        public IFieldItem this[int index]
        {
            get
            {
                // Rejects out-of-range indexes here rather than leaving the converter to fail on
                // them later.
                if (index < 0 || index >= _fieldCount)
                    throw new IndexOutOfRangeException("Accessing an unexisting field index");

                // A one-element path: this collection only exposes the top-level fields of the
                // container.
                int[] indexes = new int[1];
                indexes[0] = index;
                return new LoomStructFieldItem(_containerItem, indexes);
            }
        }

        public int Count
        {
            get { return _fieldCount; }
        }
        #endregion

        #region IEnumerable Members

        public System.Collections.IEnumerator GetEnumerator()
        {
            return new LoomStructFieldsCollectionEnumerator(this);
        }

        #endregion
        #region LoomStructFieldsCollectionEnumerator IEnumerator
        public class LoomStructFieldsCollectionEnumerator : System.Collections.IEnumerator
        {
            private int _currentIndex;
            private LoomStructFieldsCollection _fieldCollection;
            public LoomStructFieldsCollectionEnumerator(LoomStructFieldsCollection fieldCollection)
            {
                _fieldCollection = fieldCollection;
                Reset();
            }
            #region IEnumerator Members

            public void Reset()
            {
                // Starts before the first element, so Current is invalid until MoveNext has
                // returned true.
                _currentIndex = -1;
            }

            public object Current
            {
                get { return _fieldCollection[_currentIndex]; }
            }

            public bool MoveNext()
            {
                // With a field count of 3, MoveNext succeeds three times (indexes 0, 1, 2) and
                // then returns false.
                if (_currentIndex + 1 < _fieldCollection.Count)
                {
                    _currentIndex++;
                    return true;
                }
                else
                    return false;
            }
            #endregion
            
        }
        #endregion
    }// end LoomStructFieldsCollection class
    
    

    /// <summary>
    /// implements a generic LOOM network item including base operations like getting fields etc.
    /// @designPattern Bridge ({LoomNetworkItem}, {BelraVexNetworkVariable|BelraVexConfiguration})
    /// </summary>
    internal abstract class LoomNetworkItem : ILoomNetworkItem
    {
        #region MEMBERS
        /// <summary>
        /// Stored but not read anywhere in this class.
        /// </summary>
        private int _measurementSystemIndex = 0;
        private NLXType _varType;   //@associates
        private NLXSynchroValue _nlxValue;
        private int _uniqueID;
        private int _classID;


        //these are used to be able to synchroUpdate the NLX.Converter.StructuredValue:
        private FieldType _fieldType;
        /// <summary>
        /// Program ID and type scope are needed only for configuration properties; with either one
        /// unset, the shorter converter constructor is used.
        /// </summary>
        private string _programID;
        private int _typeScope;

        #endregion// end MEMBERS

        protected LoomNetworkItem(FieldType fieldType, int uniqueID,
                                  int classID, int measurementSystemIndex)
        {
            _fieldType = fieldType;
            _uniqueID = uniqueID;
            _classID = classID;
            _measurementSystemIndex = measurementSystemIndex;
        }
        /// <summary>
        /// Used for configuration properties, whose type is resolved through the program ID and
        /// type scope.
        /// </summary>
        protected LoomNetworkItem(FieldType fieldType, string programID, int typeScope, int uniqueID,
                                  int classID, int measurementSystemIndex)
            : this(fieldType, uniqueID, classID, measurementSystemIndex)
        {
            _fieldType = fieldType;
            _programID = programID;
            _typeScope = typeScope;
        }


        //to be overridden if need to...
        public abstract int TypeIndex { get; }

        /// <summary>
        /// Passing false must return a zero-filled buffer of the item's length. Type and layout
        /// come from this buffer without any network traffic.
        /// </summary>
        protected abstract byte[] getNetworkItemBytes(bool bReadFromNetwork);
        protected abstract void setNetworkItemBytes(byte[] newRawBytesValue);

        #region special operations to interface with the program code

        internal string friendlyGetFieldName(int fieldIndex)
        {
            return nlxValue[fieldIndex].Name;
        }

        internal byte[] friendlyGetNetworkItemBytes(bool bReadFromNetwork)
        {
            return getNetworkItemBytes(bReadFromNetwork);
        }

        internal void friendlySetNewValueFromRawData(byte[] newRawData)
        {
            setNetworkItemBytes(newRawData);
        }

        /// <summary>
        /// retieves the single value field output from the LonPoint RawDataToValue method
        /// being careful to refresh only if data are out-of-date
        /// </summary>
        /// <param name="fieldIndex"></param>
        /// <returns></returns>
        internal StructuredValue friendlyGetFieldValue(int fieldIndex)
        {
            // Replaces the cached converter value with a fresh network read before indexing into
            // it.
            _refreshFromNetwork();
            return nlxValue[fieldIndex];
        }

        internal string[,] friendlyGetFieldDetails(int fieldIndex)
        {
            _refreshFromNetwork();
            String[,] list;
            // For -1, only the Name, TypeIndex and Direction rows exist, so the array has 3 rows;
            // otherwise it has 8, with the value, limits, unit and type name added.
            if (fieldIndex == -1)
            {
                list = new string[3, 2];
                list[0, 1] = Name!=null ? Name.ToString() : "NO NAME";
                // TypeIndex and Direction are label-only rows; their values are left as empty
                // strings.
                list[1, 1] = "";
                list[2, 1] = "";
            }
            else
            {
                StructuredValue val = nlxValue[fieldIndex];
                list = new string[8, 2];
                list[0, 1] = val.Name.ToString();
                list[1, 1] = "";
                list[2, 1] = "";
                list[3, 0] = "Value";
                list[3, 1] = val.ToString();
                list[4, 0] = "Min";
                list[4, 1] = val.Min.ToString();
                list[5, 0] = "Max";
                list[5, 1] = val.Max.ToString();
                list[6, 0] = "Unit of Measure";
                list[6, 1] = val.UnitOfMeasure.ToString();
                list[7, 0] = "TypeName";
                list[7, 1] = val.TypeName.ToString();
            }

            // The labels in column 0 of the first three rows are written last because both
            // branches share them.
            list[0, 0] = "Name";
            list[1, 0] = "TypeIndex";
            list[2, 0] = "Direction";
            return list;
        }

        private void _refreshFromNetwork()
        {
            // Must use the same constructor choice as the lazy nlxValue getter, so the refreshed
            // and initial values decode the same way.
            if(_typeScope==0||_programID==null)
                _nlxValue= new NLXSynchroValue(_fieldType, TypeIndex, getNetworkItemBytes(true));
            else
                _nlxValue = new NLXSynchroValue(_fieldType, TypeIndex, _programID, _typeScope, -1, 0, getNetworkItemBytes(true));
        }
        #endregion //end special operations to interface with the program code

        #region ILoomNetworkItem Members

        public int uniqueID
        {
            get { return _uniqueID;  }
        }

        public int classID
        {
            get {    return _classID;  }
        }

        #endregion

        #region IValue Members

        public abstract JALBERIO.Network.IJCIValue Value { get; set; }

        #endregion

        #region IFieldItem Members

        public bool IsStructured
        {
            get {
                // A single entry means a primitive, so a structured item is one with 2 or more
                // entries.
                return nlxValue.Count > 1; // 1 is minimum size for an NLX primitive or structured object:
                // structured objects contain more than 1 fields!
            }
        }
        public IFieldItems Fields
        {
            get
            {
                if (IsStructured)
                {
                    LoomStructFieldsCollection coll = new LoomStructFieldsCollection(this,
                                                        nlxValue.Count);

                    return coll;
                }
                else return null;
            }
        }
        #endregion

        #region IBaseItem Members
        /// <summary>
        /// returns the type infos.
        /// (raw bytes are not read from the network: filled with dummy zeroes as expected)
        /// </summary>
        public JALBERIO.Network.IJCIType VarType
        {
            get {
                if (_varType == null)
                {
                    // The length is taken from the zero-filled buffer, so building the type never
                    // reads the network.
                    _varType = new NLXType(_fieldType, TypeIndex, _programID, _typeScope, getNetworkItemBytes(false).Length);
                }
                return _varType;
            }
        }

        public virtual string Name
        {
            get {
                return nlxValue.Name;
            }
            set {
                throw new Exception("this item is a LoomNetworkItem bound to a physical device and its name cannot be changed");
            }
        }
        #endregion

        #region internal utiliyy methods and props.

        // use these 2 to call create a new NLSynchroValue upon network io and
        // return it at   requests:
        private StructuredValues nlxValue
        {
            get
            {
                // The first access decodes zeroed bytes; real data appears only after a refresh
                // from the network.
                if (_nlxValue == null)
                {
                    if(_typeScope==0||_programID==null)
                        _nlxValue = new NLXSynchroValue(_fieldType, TypeIndex, getNetworkItemBytes(false));
                    else
                        _nlxValue = new NLXSynchroValue(_fieldType, TypeIndex, _programID, _typeScope,-1,0, getNetworkItemBytes(false));
                }
                return _nlxValue._nlxValue;
            }
        }
        #endregion

    }//end LoomNetworkItem class

    internal class LoomLonNV : LoomNetworkItem, ILonNV
    {
        private BelraVexNetworkVariable _netVar;

        /// <summary>
        ///  This constructor expects not to have more than one layer in the interface
        /// </summary>
        /// <param name="netVar"> the poresent object</param>
        /// <param name="measurementSystemIndex"> the measurement system index to be used by converter</param>
        public LoomLonNV(BelraVexNetworkVariable netVar, int measurementSystemIndex)
            : base(FieldType.Nv, netVar.id, (int)netVar.classId, measurementSystemIndex)
        {
            _netVar = netVar;
        }

        public override string Name { get { return _netVar.Name; } }

        /// <summary>
        /// True only for input variables; every other direction value reads as false.
        /// </summary>
        public bool Direction { get { return _netVar.direction == eBelraVexNvDirection.eNVdirIn; } }

        public bool IsConfiguration { get { return _netVar.isConfiguration; } }

        public string SelfDoc { get { return _netVar.selfDoc; } }

        public JALBERIO.Network.LON.ILonCPs CPs { get { throw new NotImplementedException("TBD"); } }

        public override int TypeIndex { get { return _netVar.typeIndex; } }

        public override JALBERIO.Network.IJCIValue Value
        {
            get
            {
                // A structured variable is represented as a whole with index -1; a primitive uses
                // field 0.
                if (IsStructured)
                    return new NetworkNLXValue(this, -1);
                else
                    return new NetworkNLXValue(this, 0);
            }
            set
            {
                // compare the IType of this field with the compatibility of the source value:
                IJCIType myType = this.VarType;
                IJCIType sourceType = value.VarType;
                // Both types must be known before a compatibility check can be made.
                if (sourceType == null || myType == null) throw new InvalidOperationException("no type info available: cannot change value");

                // Only the raw bytes of the source are written. The source must already be in this
                // variable's binary layout, and CanCastTo is the only check on that.
                if (sourceType.CanCastTo(myType) == true)
                {
                    friendlySetNewValueFromRawData(value.rawData);
                }
                else throw new InvalidCastException("the new value is not compatible with my type");
            }
        }

        protected override byte[] getNetworkItemBytes(bool bReadFromNetwork)
        {
            if (bReadFromNetwork == true)
            {
                // The network value arrives as an object and is cast to a byte array; any other
                // runtime type throws InvalidCastException.
                return (byte[])_netVar.rawNetworkValue;
            }
            // else:
            return new byte[_netVar.length];
        }
        protected override void setNetworkItemBytes(byte[] newRawBytesValue)
        {
            _netVar.rawNetworkValue = newRawBytesValue;
        }
    }//end LoomLonNV

    internal class LoomLonNVI : LoomLonNV, ILonNVI
    {
        public LoomLonNVI(BelraVexNetworkVariable netVar, int measurementSystemIndex)
            : base(netVar, measurementSystemIndex)
        {
        }
    }// end LoomLonNVI class

    internal class LoomLonNVO : LoomLonNV, ILonNVO
    {
        /// <summary>
        ///  This constructor expects not to have more than one layer in the interface
        /// </summary>
        /// <param name="netVar"> the poresent object</param>
        /// <param name="measurementSystemIndex"> the measurement system index to be used by converter</param>
        public LoomLonNVO(BelraVexNetworkVariable netVar, int measurementSystemIndex)
            : base(netVar, measurementSystemIndex)
        {
        }

        /// <summary>
        /// Writes to output variables are refused here, so the Value setter throws after the type
        /// check passes.
        /// </summary>
        protected override void setNetworkItemBytes(byte[] newRawBytesValue)
        {
            throw new Exception("A network bound NVO cannot be changed");
        }
    }//end LoomLonNVO class

    #region LoomLonNVCollection IEnumerator
    // these two classes implement the IEnumerator functionality for use in foreach loops
    // on the collection of network variables

    internal class LoomLonNVs : ILonNVs
    {
        private BelraVexNetworkVariables _netVars;
        private int _measurementSystemIndex;
        /// <summary>
        /// creates a new LonNVCollection
        /// </summary>
        /// <param name="netVars">the network variables collection to be used in thje new collection</param>
        /// <param name="measurementSystemIndex">the converter system index</param>
        public LoomLonNVs(BelraVexNetworkVariables netVars, int measurementSystemIndex)
        {
            _netVars = netVars;
            _measurementSystemIndex = measurementSystemIndex;
        }

        public ILonNV this[int index]
        {
            get
            {
                // allow access to single elements:
                BelraVexNetworkVariable netVar = _netVars[index + 1]; //skip index 0: it is resevered for something else...
                if (netVar.direction == eBelraVexNvDirection.eNVdirIn)
                    return new LoomLonNVI(netVar, _measurementSystemIndex);
                else
                    return new LoomLonNVO(netVar, _measurementSystemIndex);
            }
        }

        public int Count
        {
            get { return _netVars.count; }
        }

        #region IEnumerator implementation
        public System.Collections.IEnumerator GetEnumerator()
        {
            return new LonNVsEnumerator(_netVars, _measurementSystemIndex);
        }
        #endregion

        #region LonNVsEnumerator IEnumerator
        public class LonNVsEnumerator : System.Collections.IEnumerator
        {
            private int _currentIndex;
            private int _measurementSystemIndex;
            private BelraVexNetworkVariables _netVars;
            public LonNVsEnumerator(BelraVexNetworkVariables netVars, int measurementSystemIndex)
            {
                _measurementSystemIndex = measurementSystemIndex;
                _netVars = netVars;
                Reset();
            }
            #region IEnumerator Members
            public void Reset()
            {
                // Starts at 0 so that the first MoveNext moves to 1, the first element. The last
                // successful MoveNext leaves the index at count.
                _currentIndex = 0;
            }

            public object Current
            {
                get
                {
                    // Reading Current before the first MoveNext indexes element 0.
                    BelraVexNetworkVariable netVar = _netVars[_currentIndex];
                    if (netVar.direction == eBelraVexNvDirection.eNVdirIn)
                        return new LoomLonNVI(netVar, _measurementSystemIndex);
                    else
                        return new LoomLonNVO(netVar, _measurementSystemIndex);
                }
            }

            public bool MoveNext()
            {
                if (_currentIndex < _netVars.count)
                {
                    _currentIndex++;
                    return true;
                }
                else
                    return false;
            }
            #endregion
        }
        #endregion
    } // end LoomLonNVs class
    internal class LoomLonCPs : ILonCPs
    {
        #region MEMBERS
        private BelraVexConfigurations[] _confs;
        /// <summary>
        /// Passed to every configuration property so the converter can resolve program-scoped
        /// types.
        /// </summary>
        private string _programID; //needed by converter api
        private int _measurementSystemIndex;
        #endregion MEMBERS
        /// <summary>
        /// creates a new LonNVCollection
        /// </summary>
        /// <param name="confs"> the configuration properties collections per interface</param>
        /// <param name="programID">the current loom program ID (needed by converter API)</param>
        /// <param name="measurementSystemIndex">the converter system index</param>
        public LoomLonCPs(BelraVexConfigurations[] confs, string programID, int measurementSystemIndex)
        {
            _confs = confs;
            _programID = programID;
            _measurementSystemIndex = measurementSystemIndex;
        }

        public ILonCP this[int index]
        {
            get
            {
                // find the interface this index falls in:
                int interface_index = 0;
                //   find the correct interface:
                while (index >= _confs[interface_index].count)
                {
                    index -= _confs[interface_index].count; //take out the current interface configurations:
                    interface_index++;
                }// end while

                // allow access to single elements:
                BelraVexConfiguration conf = _confs[interface_index][index + 1];
                return new LoomLonCP(conf, _programID, _measurementSystemIndex);
            }
        }

        public int Count
        {
            get
            {
                // The flat count is the sum over all interfaces; it matches the range the indexer
                // decodes.
                int cpCount = 0;
                for (int i = 0; i < _confs.Length; i++)
                    cpCount += _confs[i].count;
                return cpCount;
            }
        }

        #region IEnumerator implementation

        public System.Collections.IEnumerator GetEnumerator()
        {
            return new LonCPsEnumerator(_confs, _programID, _measurementSystemIndex);
        }
        #endregion

        #region LonCPsEnumerator IEnumerator
        public class LonCPsEnumerator : System.Collections.IEnumerator
        {
            private int _currentIndex, _interfaceIndex;
            private BelraVexConfigurations[] _confs;
            private string _programID;
            private int _measurementSystemIndex;
            public LonCPsEnumerator(BelraVexConfigurations[] confs, string programID, int measurementSystemIndex)
            {
                _measurementSystemIndex = measurementSystemIndex;
                _confs = confs;
                _programID = programID;
                Reset();
            }
            #region IEnumerator Members
            public void Reset()
            {
                _interfaceIndex = 0;
                _currentIndex = 0;
            }

            public object Current
            {
                get
                {
                    // Fires an assertion only when Current is read outside a valid position; with a
                    // debugger or the default listener this can stop or interrupt iteration.
                    Trace.Assert(_currentIndex >= 1 && _currentIndex <= _confs[_interfaceIndex].count, "VERIFICARE ITERATORE??");
                    BelraVexConfiguration conf = _confs[_interfaceIndex][_currentIndex];
                    return new LoomLonCP(conf, _programID, _measurementSystemIndex);
                }
            }

            public bool MoveNext()
            {
                // Moving to the next interface restarts the position and moves on from there. An
                // interface whose collection is empty is skipped.
                if (_currentIndex >= _confs[_interfaceIndex].count) // we are at the end of the COLLECTION
                {
                    if (_interfaceIndex < _confs.Length - 1) // 0 based index...
                    {
                        _interfaceIndex++;
                        _currentIndex = 0;
                        return MoveNext();
                    }
                    else
                        return false;
                }
                else // we are NOT at the end of the collection: look further
                {
                    _currentIndex++;
                    return true;
                }
            }
            #endregion
        }
        #endregion
    }//end LoomLonCPs class
    internal class LoomLonCP : LoomNetworkItem, ILonCP
    {
        BelraVexConfiguration _cp;
        /// <summary>
        ///  This constructor expects not to have more than one layer in the interface
        /// </summary>
        /// <param name="cp"></param>
        /// <param name="measurementSystemIndex"></param>
        public LoomLonCP(BelraVexConfiguration cp, string programID, int measurementSystemIndex)
            : base(FieldType.CpT, programID, cp.typeScope, cp.id, (int)cp.classId, measurementSystemIndex)
        {
            _cp = cp;
        }

        public override JALBERIO.Network.IJCIValue Value
        {
            get
            {
                return new NetworkNLXValue(this, 0);
            }
            set
            {
                throw new Exception("TO BE DONE");
            }
        }

        public override int TypeIndex { get { return _cp.typeIndex; } }

        public JALBERIO.Network.LON.ILonNVs NVs { get { return null; /* no NVs for CPs...*/ } }

        protected override byte[] getNetworkItemBytes(bool bReadFromNetwork)
        {
            if (bReadFromNetwork == true)
                return (byte[])_cp.rawNetworkValue;
            // else:
            return new byte[_cp.lengthValue];
        }
        protected override void setNetworkItemBytes(byte[] newRawBytesValue)
        {
            _cp.rawNetworkValue = newRawBytesValue;
        }
    }// end LoomLonCP class
    #endregion // end LoomLonNVCollection IEnumerator

    #region LoomNetworkProfileStepByStep
    /// <summary>
    /// This class acts as the high level object holding all the 
    /// network elements within a physical step-by-step LOOM device:
    /// it provides methods to get network variables and their fields, configuration properties
    /// etc.
    /// </summary>
    internal class LoomNetworkProfileStepByStep : ILonProfile
    {
        private BelraVexDevice loomDevice;
        private int _measurementSystemIndex;
        /// <summary>
        /// instantiate a loom LonProfile object from a loom object containing the info
        /// </summary>
        /// <param name="theLoom">the loom object to be wrapped</param>
        /// <param name="measurementSystemIndex"></param>
        public LoomNetworkProfileStepByStep(BelraVexDevice theLoom, int measurementSystemIndex)
        {
            loomDevice = theLoom;
            _measurementSystemIndex = measurementSystemIndex;
        }

        #region ILonProfile Members

        public string ProgramID
        {
            get { return loomDevice.programId; }
        }

        /// <summary>
        /// gets a LonNVCollection containing all network variables
        /// this profile is made of
        /// </summary>
        public ILonNVs NVs
        {
            get
            {
                // A new wrapper on every access; nothing is cached between calls.
                return new LoomLonNVs(loomDevice.networkVariables, _measurementSystemIndex);
            }
        }

        /// <summary>
        /// Gets a LonCPCollection containing all configuration properties
        /// this profile is made of
        /// </summary>
        public ILonCPs CPs
        {
            get
            {
                //We got to iterate to get configuration properties
                //for each interface of the loom device:
                int count = loomDevice.interfaces.count;
                BelraVexConfigurations[] confs = new BelraVexConfigurations[count];
                for (int i = 0; i < count; i++)
                    confs[i]= loomDevice.interfaces[i + 1].ALLconfigurations;
                return new LoomLonCPs( confs, loomDevice.programId, _measurementSystemIndex);
            }
        }
        #endregion
    }//end LoomNetworkProfileStepByStep class

    #endregion //end LoomNetworkProfileStepByStep
}
