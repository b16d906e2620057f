/*
 * Builds and caches type descriptions from an XML catalogue. The catalogue is loaded once, from
 * the path DBConnections supplies, when the single instance is created. Build resolves an ID to an
 * element of that catalogue, and pGetTypeFromSNVT copies the element into a MyType record.
 * GetNativeType and pGenericType then classify the record and fill in any missing limits, and the
 * matching concrete type is constructed, has fixTypes called and is stored in _pool under the
 * requested ID. Struct elements recurse, because pBuildFields calls Build for each member.
 * Hardware and behaviour enums are built from XML nodes the caller passes in and kept in a second
 * dictionary that GetSpecialType reads; ClearPool empties only _pool.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using JALBERIO.Common.Exceptions;
using System.Xml;
using JALBERIO.Common.Signals;
using JALBERIO.Common.Types.Signals;
using JALBERIO.Utilities.Generics;
using JALBERIO.Utilities.Converters;
using JALBERIO.Common.Utilities;
namespace JALBERIO.Common.Types
{
    #region Based SNVT XML Description
    /// <summary>
    /// Singleton builder: the constructor is private, so the only instance comes from GetInstance
    /// or CreateInstance and keeps the loaded catalogue and both caches for its lifetime.
    /// </summary>
    [Serializable]
    public class TypeBuilder : ITypeBuilder
    {
        public const string   SNVT_PREFIX = "SNVT";
        /// <summary>
        /// Names of child elements that pGetTypeFromSNVT reads from a type element; a child whose
        /// name matches none of them is skipped.
        /// </summary>
        public const string   XML_ELEM_SNVT_NAME = "Name";
        public const string   XML_ELEM_SNVT_NATIVE_TYPE = "Type";
        public const string   XML_ELEM_SNVT_SIZE = "Length";
        public const string   XML_ELEM_SNVT_UNITS = "Unit";
        public const string   XML_ELEM_SNVT_INVALID_VALUE = "InvalidValue";
        public const string XML_ELEM_SNVT_MIN_VAL = "Min";
        public const string XML_ELEM_SNVT_MAX_VAL = "Max";
        public const string   XML_ELEM_SNVT_A_COEF = "A_Coef";
        public const string   XML_ELEM_SNVT_B_COEF = "B_Coef";
        public const string   XML_ELEM_SNVT_C_COEF = "C_Coef";
        /// <summary>
        /// Factor and N2Region are attributes of the type element rather than child elements. Both
        /// are parsed with byte.Parse, so values outside 0..255 throw.
        /// </summary>
        public const string   XML_ATT_SNVT_FACTOR = "Factor";
        public const string   XML_ATT_SNVT_N2_REGION = "N2Region";
        public const string   XML_ELEM_SNVT_BACNET_UNIT = "BACnetUnit";

        /// <summary>
        /// Fields has one child per struct member, named after the member, whose text is the
        /// member's type ID without the "SNVT_" prefix. Enums has one child per state, named after
        /// the state, whose text is its numeric value.
        /// </summary>
        public const string   XML_ELEM_SNVT_FIELDS = "Fields";
        public const string   XML_ELEM_SNVT_ENUMS = "Enums";

        public const string XML_ELEM_SNVT_MEASUREMENT = "Measure";
        public const string XML_ELEM_SNVT_DEFAULT_VALUE = "DefaultValue";

        /// <summary>
        /// Accepted texts of the Type element; GetNativeType maps each of them to an eNativeType,
        /// and TYPE_N2 is also the native-type label stamped on types from BuildN2Type.
        /// </summary>
        public const string TYPE_ENUM = "Enum";
        public const string TYPE_STRUCT = "Struct";
        public const string TYPE_UNSIGNED_NUMERIC = "UnsignedNumeric";
        public const string TYPE_SIGNED_NUMERIC = "SignedNumeric";
        public const string TYPE_FLOAT = "Float";
        public const string TYPE_BITFIELD = "Bitfield";
        public const string TYPE_TEXTUAL = "Textual";
        public const string TYPE_USER = "User";
        public const string TYPE_N2 = "N2Type";
        #endregion
        /// <summary>
        /// Catalogue document. Every lookup calls SelectSingleNode on its root with the type ID as
        /// the path, so an ID must be usable as an XML element name.
        /// </summary>
        private XmlDocument _oXmlDocument = new XmlDocument();
        /// <summary>
        /// Cache of built types. Build keys it by the requested ID, including any "&amp;field"
        /// suffix, and BuildN2Type keys it by "N2_" IDs; entries stay until ClearPool.
        /// </summary>
        private Hashtable _pool;

        /// <summary>
        /// Set on the first GetInstance or CreateInstance call and returned by every later call.
        /// </summary>
        static TypeBuilder _theInstance; // instancia unica (singleton)

        // This dictionary is created to be able to duplicate
        // only one type of bitfield in the whole system
        Dictionary<string, IType> m_oDictSpecialTypes;
        /// <summary>
        /// Offset added to the numeric eN2Type value to form N2 IDs: a region whose enum value is 3
        /// gets "N2_80003", which keeps these keys apart from catalogue IDs in the shared pool.
        /// </summary>
        const int kStartN2IndexSnvtID = 80000;
        #region Construtor, Creator
        /// <summary>
        /// Load runs first and throws if the catalogue file is missing or malformed. Because
        /// _theInstance is assigned only after the constructor returns, such a failure leaves it
        /// null, and the next accessor call tries again.
        /// </summary>
        private TypeBuilder()
        {
            _oXmlDocument.Load(DBConnections.GetInstance().SNVTFile);
            // Initial capacity 100 with load factor 0.8, so the table grows only after about 80
            // cached types.
            _pool = new Hashtable(100, 0.8f);

            // Holds hardware and behaviour enums keyed by upper-case strings; GetSpecialType
            // upper-cases its argument to match.
            m_oDictSpecialTypes = new Dictionary<string, IType>();

            // Obtaining or creating these managers here means the signal, unit-of-measure and
            // type-default singletons exist once the builder does.
            SignalsManager.GetInstance();
            UoM.UoMManager.CreateInstance();
          
            TypeDefaultManager.CreateInstance();
        }
        #endregion

        #region Static Methods
        /// <summary>
        /// Creates the builder on the first call and returns that same object afterwards.
        /// </summary>
        public static TypeBuilder GetInstance()
        {
            if (_theInstance == null)
            {
                _theInstance = new TypeBuilder();
            }
            return _theInstance;
        }

        /// <summary>
        /// Behaves exactly like GetInstance: it creates the instance only if none exists, so
        /// calling it a second time does not replace the catalogue.
        /// </summary>
        public static TypeBuilder CreateInstance()
        {
            if (_theInstance == null)
            {
                _theInstance = new TypeBuilder();
            }
            return _theInstance;
        }
        #endregion

        #region Instance Methods
        /// <summary>
        /// Wraps caller-supplied name/value pairs as an enum type. Every call returns a new object
        /// with the fixed ID "SNVT_0" and the native-type label "EnumOverride", and the result is
        /// not added to _pool.
        /// </summary>
        public IEnumType BuildEnumType(IEnumerable<INameValueCouple<int, string>> stateList)
        {
            IEnumType obj = null;

            // A sequence that already implements IStates is used as it is; any other sequence is
            // copied pair by pair into new State objects.
            IStates oStates = stateList as IStates;
            if (oStates == null)
            {
                List<IState> oLstStates = new List<IState>();
                foreach (INameValueCouple<int, string> oVal in stateList)
                {
                    oLstStates.Add(new State(oVal.Name, oVal.Value));
                }

                oStates = new States(oLstStates);
            }

            obj = new EnumType("SNVT_0", "EnumOverride", null, null, oStates);
            return obj;
        }

        public IState BuildState(string name, int value)
        {
            return new State(name, value);
        }

        /// <summary>
        /// Delegates to SignalsManager and returns whatever signal it holds for sID; no caching
        /// happens here.
        /// </summary>
        public ISignalType BuildAnalogSignal(string sID)
        {
            ISignalType TheSignal;
            
            TheSignal = SignalsManager.GetInstance().GetSignal(sID);

            return TheSignal;
        }

        /// <summary>
        /// Returns the digital signal held by SignalsManager; the builder adds nothing to it.
        /// </summary>
        public ISignalType BuildDigitalSignal()
        {
            ISignalType TheSignal;

            TheSignal = SignalsManager.GetInstance().GetDigitalSignal();

            return TheSignal;
        }

        /// <summary>
        /// Builds, or fetches from _pool, the numeric or array type for one N2 region. The byte
        /// size and native type depend on the region, while the range bounds come from Constants.
        /// Every branch uses scale coefficients 1,0,0, no invalid value and a default of 0.
        /// </summary>
        public IType BuildN2Type(eN2Type region)
        {
            Type type = null;
            // The enum value plus kStartN2IndexSnvtID gives the pool key, for example "N2_80001"
            // for a region whose numeric value is 1.
            string sID = "N2_" + ((int)region + kStartN2IndexSnvtID);

            if (_pool.Contains(sID))
                type = (Type)_pool[sID];
            else
            {
                // The display name is the enum's string form with " Type" appended.
                string sName = EnumStringConverter.EnumToString<eN2Type>(region)+" Type";

                switch (region)
                {
                    #region normal cases

                    // Regions 1, 3 and 5 are 4-byte floats spanning the full float range.
                    case eN2Type.Region_1:     //N2 region 1
                    case eN2Type.Region_3:     //N2 region 3
                    case eN2Type.Region_5:    //N2 region 5
                        type = new NumericType(sID, TYPE_N2, sName, 0x0, (byte)region, 4, "", new NumericValue((float)Constants.MIN_FLOAT), new NumericValue((float)Constants.MAX_FLOAT),
                            1.0, 0.0, 0.0, null, new NumericValue((float)0), eNativeType.Float);
                    break;
                    #endregion

                    #region special cases
                    // Region 6 is a 2-byte unsigned value limited to the UN2 bounds.
                    case eN2Type.Region_6:     //N2 region 6
                        type = new NumericType(sID, TYPE_N2, sName, 0x0, (byte)region, 2, "", new NumericValue((int)Constants.MIN_UN2), new NumericValue((int)Constants.MAX_UN2),
                            1.0, 0.0, 0.0, null, new NumericValue((float)0), eNativeType.UN2);
                    break;

                    #endregion

                    #region Don't Cares

                    // Regions 2, 4 and 7 are 1-byte unsigned values limited to the UN1 bounds.
                    case eN2Type.Region_2:
                    case eN2Type.Region_4:    //N2 region 4
                    case eN2Type.Region_7:
                        type = new NumericType(sID, TYPE_N2, sName, 0x0, (byte)region, 1, "", new NumericValue((int)Constants.MIN_UN1), new NumericValue((int)Constants.MAX_UN1),
                            1.0, 0.0, 0.0, null, new NumericValue((float)0), eNativeType.UN1);
                        break;
                    #endregion
                    // The array's element type is the Region_7 type, obtained by a recursive call
                    // that also caches that element type under its own key.
                    case eN2Type.N2_ARRAY:
                        type = new ArrayType(sID, TYPE_N2, sName, 0x0, 0,
                            null,
                            null,
                            BuildN2Type(eN2Type.Region_7)
                            );
                        break;
                }

                // A region missing from the switch leaves type null. Nothing is cached and null is
                // returned, so each later call for that region repeats the lookup.
                if (type != null)
                {
                    type.fixTypes();
                    _pool.Add(sID, type);
                }
            }
            return type;
        }

        /// <summary>
        /// Main entry point. It normalises the ID, returns the pooled type if one exists, and
        /// otherwise reads the catalogue element, classifies it and constructs a Text, Numeric,
        /// Enum or Struct type. It returns null when the catalogue has no such element and throws
        /// TypesException when the native type cannot be classified.
        /// </summary>
        public IType Build(string ID)
        {
            string composedId = "";
            eGenericType enumGenericType;

            Type retVal = null;
            //recover composed ID
            #region Add prefix if not present
            if (!ID.StartsWith("SNVT_"))
                ID = "SNVT_" + ID;
            #endregion

            // The pool key keeps any "&" suffix while the catalogue lookup drops it.
            // Build("Temp&Inlet") caches under "SNVT_Temp&Inlet" but reads element "SNVT_Temp", so
            // struct members of the same type can each hold their own instance and field name.
            composedId = ID;
            //Checa se tem & na string
            if (ID.IndexOf("&") >= 0)
            {
                // Everything from the first "&" on is cut off, so only the part before it names
                // the catalogue element.
                ID = composedId.Substring(0, ID.IndexOf("&"));
            }
            if (_pool.Contains(composedId))
                retVal = (Type)_pool[composedId];
            else
            {
                // A null result means no element matched. It is returned without being cached, so
                // a repeated request searches the document again.
                MyType myType = pGetTypeFromSNVT(ID);
                if (myType == null)
                    return null;

                eNativeType enNativeType = GetNativeType(myType.nativeType, myType.size);
                // pGenericType chooses the branch and also writes default min, max and invalid
                // values into myType, so it must run before the constructors below read those
                // fields.
                enumGenericType = pGenericType(enNativeType, myType);

                switch(enumGenericType)
                {
                    #region Text
                    #region Textual
                    // For text types the Length element becomes the character length.
                    case eGenericType.TEXT:
                            retVal = new TextType(ID, myType.nativeType, myType.name,
                                myType.factor, myType.N2Region,
                                (int)myType.size, (ITextValue)myType.oInvalidVal, (ITextValue)myType.oDefaultVal);
                            retVal.fixTypes();
                        break;
                        #endregion
                        #endregion
                        #region Numeric
                    #region Signed/Unsigned/Special Float
                    // This branch covers the signed, unsigned, float and bitfield native types,
                    // and passes the scaling coefficients and units read from the catalogue.
                    case eGenericType.Numeric:
                        {
                                retVal = new NumericType(ID, myType.nativeType, myType.name,
                                myType.factor, myType.N2Region, (int)myType.size, myType.units,
                                (NumericValue)myType.oMinVal, (NumericValue)myType.oMaxVal, myType.ACoef,
                                    myType.BCoef, myType.CCoef, (NumericValue)myType.oInvalidVal,
                                    (NumericValue)myType.oDefaultVal, enNativeType);
                            retVal.fixTypes();

                        break;
                    }
                    #endregion
                    #endregion
                    #region Enum
                    #region Enum Type

                    // Enum types always get size 1, matching pGetTypeFromSNVT, which forces the
                    // size of enums to 1.
                    case eGenericType.ENUM:
                        {
                        retVal = new EnumType(ID, myType.nativeType, myType.name,
                            myType.factor, myType.N2Region, 1, (EnumValue)myType.oInvalidVal,
                            (EnumValue)myType.oDefaultVal, myType.states);
                        retVal.fixTypes();
                            break;
                        }
                    #endregion
                    #endregion
                    #region Bitfield
                    #region Field Type
                    // Catalogue entries whose Type is Struct arrive here. Their member list was
                    // built by pBuildFields, and their size includes the members' sizes.
                    case eGenericType.BITFIELD:
                            retVal = new StructType(ID, myType.nativeType, myType.name,
                                myType.factor, myType.N2Region, myType.size, (StructValue)myType.oInvalidVal,
                                (StructValue)myType.oDefaultVal, myType.fields);
                            retVal.fixTypes();
                        break;
                    #endregion
                    #endregion
                    // Reached for User, for unknown type texts, for sizes GetNativeType does not
                    // support (such as UnsignedNumeric with Length 3) and for N2Type entries, all
                    // of which pGenericType reports as USER.
                    default:
                        retVal = null;
                        throw new TypesException("The Type [" + ID + "] " + myType.name +
                            "\nhas a Native Type (" + myType.nativeType + ") that is unknown!");
                }
                #region Add to pool
                // Stored under the full composed ID, so later requests with the same suffix get
                // this exact object.
                if ((retVal != null))
                    _pool.Add(composedId, retVal);
                #endregion
            }
            return retVal;
        }

        /// <summary>
        /// Builds, once per device, enum type and node name, an enum whose states come from the
        /// children of node. The first result is stored in m_oDictSpecialTypes, and later calls
        /// with the same key return it without reading node again.
        /// </summary>
        public IEnumType BuildHwAttribute(XmlNode node, eHwEnumType hwEnumType, string strDeviceName)
        {
            EnumType oEnumType;
            States oEnumStates;

            // to avoid build the same enum twice, we have this control of type dictionary
            string strItemKey = strDeviceName + "|HwEnum_" + hwEnumType + "_" + node.Name;
            // Example key: device "dev1", hwEnumType TEXT and node "Speed" give
            // "DEV1|HWENUM_TEXT_SPEED".
            strItemKey = strItemKey.ToUpper();   // all caps for using the key when obtaining from the dictionary

            if (!m_oDictSpecialTypes.ContainsKey(strItemKey))
            {
                // nao tem no dicionario, cria para checar se deve ser adicionao agora
                oEnumStates = pBuildEnums(node, hwEnumType);

                // The upper-case key doubles as the type ID, so GetSpecialType can find this type
                // by its ID.
                oEnumType = new EnumType(strItemKey, "HwEnum", node.Name, 0, 0, 1, null, null,
                    oEnumStates);

                if (oEnumType != null)
                    oEnumType.fixTypes();

                m_oDictSpecialTypes.Add(strItemKey, oEnumType);
            }
            else
            {
                oEnumType = m_oDictSpecialTypes[strItemKey] as EnumType;
            }

            return oEnumType;
        }

        /// <summary>
        /// Static helper that creates a new text type of the given length on each call. It uses N2
        /// region 7 and is not pooled, so two calls with the same length return distinct objects.
        /// </summary>
        public static IType BuildText(int length)
        {
            TextType type;
            string strName = "Text_" + length;
            type = new TextType(strName, "Text", "", 0x0, 7, length, null, null);
            if (type != null)
            {
                type.fixTypes();
            }
            return type;
        }

        /// <summary>
        /// Builds an enum from an attribute element's nested state list. Its default is the first
        /// state in document order, and its factor comes from the catalogue entry "SNVT_" + id when
        /// id is given. A new type is built and returned on every call, but only the first one
        /// built for a given key is stored for GetSpecialType.
        /// </summary>
        public IEnumType BuildBehaviorAttribute(XmlNode attNode, string id, string strSwObjectID)
        {
            EnumType oEnumType;
            States oAttributeStates;      
            State oFirstState = null;
            byte factor = 0;    

            // Returns the states sorted by value and, through the ref parameter, the first state
            // in the order the document lists them.
            oAttributeStates = pBuildAttributeStates(attNode, ref oFirstState);

            // Verify if is a Normalized Attribute
            // if id attribute in not null then it is normalized attribute
            if (id != null)
                factor = GetFactor(id);

            // Cria uma chave para o dictionario
            // {sw instance}|{id}
            //---------------------
            string strItemKey = strSwObjectID.ToUpper() + "|" + attNode.Name.ToUpper();

           // The key is "{swObjectID}|{ATTRIBUTE}" in upper case, for example "AHU1|SUPERVISOR",
           // and it is also the type's ID.
           oEnumType = new EnumType(strItemKey, "AttEnum", attNode.Name, factor, 0, 1, null, null,
                oAttributeStates);

            if (oEnumType != null)
                oEnumType.fixTypes();

            // The default is set after fixTypes, from the state captured before sorting, so it can
            // differ from the lowest-valued state.
            oEnumType.SetDefault(oEnumType.CreateValue(oFirstState));

           // An existing entry is kept: a second call for the same object and attribute returns a
           // new type, but GetSpecialType still yields the first.
           if (!m_oDictSpecialTypes.ContainsKey(oEnumType.ID))
            m_oDictSpecialTypes.Add(oEnumType.ID, oEnumType);

           return oEnumType;
            
        }

        /// <summary>
        /// Looks up hardware and behaviour enums by ID regardless of case, and returns null when
        /// nothing is stored under that ID.
        /// </summary>
        public IType GetSpecialType(string strTypeID)
        {
            IType outType = null;

            m_oDictSpecialTypes.TryGetValue(strTypeID.ToUpper(), out outType);
                
            return outType;
        }

        /// <summary>
        /// Reads the Factor attribute of catalogue element "SNVT_" + id, or 0 when the attribute is
        /// absent. Parsing a struct entry also runs Build for its members, which fills _pool.
        /// </summary>
        public byte GetFactor(string id)
        {
            MyType oMyType = new MyType();
            
            oMyType = pGetTypeFromSNVT("SNVT_" + id);

            return oMyType.factor;
        }

        /// <summary>
        /// Returns the Length of "SNVT_" + id. An enum reports 1, and a struct whose Type element
        /// comes after its Length reports the sum of its members' sizes.
        /// </summary>
        public Int16 GetSize(string id)
        {
            MyType oMyType = new MyType();

            oMyType = pGetTypeFromSNVT("SNVT_" + id);

            return oMyType.size;
        }

        /// <summary>
        /// True only when the Type element's text is exactly "Struct".
        /// </summary>
        public bool IsStruct(string id)
        {
            MyType oMyType = new MyType();
            oMyType = pGetTypeFromSNVT("SNVT_" + id);
            return oMyType.nativeType == TYPE_STRUCT;
        }

        /// <summary>
        /// STRUCT_ID is used as the full element name with no prefix added. The method returns the
        /// text of the Fields child named name, which is the member's type ID without prefix, or
        /// null when the struct or member is absent.
        /// </summary>
        public string GetIDFromName(string STRUCT_ID, string name)
        {
            XmlNode oNode, oSubNode;
            string ID = null;
            oNode= _oXmlDocument.DocumentElement.SelectSingleNode(STRUCT_ID);

            if (oNode != null)
            {
                oSubNode = oNode.SelectSingleNode(XML_ELEM_SNVT_FIELDS);
                if (oSubNode != null)
                {
                    foreach (XmlNode fieldNode in oSubNode.ChildNodes)
                    {
                        if (fieldNode.Name == name)
                        {
                            ID = fieldNode.FirstChild.Value;
                            break;
                        }
                    }
                }
            }

            return ID;
        }

        /// <summary>
        /// Maps a Type text and byte size to an eNativeType. N2Type, UnsignedNumeric, SignedNumeric
        /// and Bitfield accept sizes 1, 2 and 4 only, and any other size leaves Invalid. Enum,
        /// Struct, Textual and User ignore the size, and an unknown text gives Invalid.
        /// </summary>
        public static eNativeType GetNativeType(string nativeType,
            short size)
        {

            eNativeType retVal = eNativeType.Invalid;
            switch (nativeType)
            {
                #region Unsigned, Signed, Float, Enum, Struct and Bits
                #region Unsigned Numeric
                case TYPE_N2:

                    switch (size)
                    {
                        #region 1 byte (8 bits) = N2 Numeric Byte
                        case 1:
                            retVal = eNativeType.N2_NUMERIC_BYTE;
                            break;
                        #endregion

                        #region 2 bytes (16 bits) = N2 Numeric Word
                        case 2:
                            retVal = eNativeType.N2_NUMERIC_WORD;
                            break;
                        #endregion

                        #region 4 bytes (32 bits) = N2 Numeric Long
                        case 4:
                            retVal = eNativeType.N2_NUMERIC_LONG;
                            break;
                        #endregion

                    }
                    break;

                case TYPE_UNSIGNED_NUMERIC:
                    switch (size)
                    {
                        #region 1 byte (8 bits) = Unsigned Numeric Byte
                        case 1:
                            retVal = eNativeType.UN1;
                            break;
                        #endregion

                        #region 2 bytes (16 bits) = Unsigned Numeric Word
                        case 2:
                            retVal = eNativeType.UN2;
                            break;
                        #endregion

                        #region 4 bytes (32 bits) = Unsigned Numeric Long
                        case 4:
                            retVal = eNativeType.UN4;
                            break;
                        #endregion
                    }
                    break;
                #endregion

                #region Signed Numeric
                case TYPE_SIGNED_NUMERIC:
                    switch (size)
                    {
                        #region 1 byte (8 bits) = Signed Numeric Byte
                        case 1:
                            retVal = eNativeType.SN1;
                            break;
                      
                        #endregion

                        #region 2 bytes (16 bits) = Signed Numeric Word
                        case 2:
                            retVal = eNativeType.SN2;
                            break;
                        #endregion

                        #region 4 bytes (32 bits) = Signed Numeric Long
                        case 4:
                            retVal = eNativeType.SN4;
                            break;
                        #endregion
                    }
                    break;
                #endregion Signed Numeric

                #region Float
                case TYPE_FLOAT:
                    // Size 2 gives ShortFloat and any other size, including 0 when the entry has
                    // no Length element, gives Float.
                    switch (size)
                    {
                        #region 2 bytes (16 bits) = Float
                        case 2:
                            retVal = eNativeType.ShortFloat;
                            break;
                        #endregion

                        #region any other size = Float
                        default:
                            retVal = eNativeType.Float;
                            break;
                        #endregion
                    }
                    break;
                #endregion Float

                #region Enum
                case TYPE_ENUM:
                    retVal = eNativeType.Enumeration;
                    break;
                #endregion Enum

                #region Struct
                case TYPE_STRUCT:
                    retVal = eNativeType.Struct;
                    break;
                #endregion

                #region Bits
                case TYPE_BITFIELD:
                    switch (size)
                    {
                        #region 1 byte (8 bits) = Bits Byte
                        case 1:
                            retVal = eNativeType.BF1;
                            break;
                        #endregion

                        #region 2 bytes (16 bits) = Bits Word
                        case 2:
                            retVal = eNativeType.BF2;
                            break;
                        #endregion

                        #region 4 bytes (32 bits) = Bits Long
                        case 4:
                            retVal = eNativeType.BF4;
                            break;
                        #endregion
                    }
                    break;

                #endregion

                #region Text

                #region Textual
                case TYPE_TEXTUAL:
                    retVal = eNativeType.Textual;
                    break;
                #endregion
                #endregion

                #region User
                case TYPE_USER:
                    retVal = eNativeType.User;
                    break;
                #endregion

                #endregion Unsigned, Signed, Float, Enum, Struct and Bits
                default:
                    retVal = eNativeType.Invalid;
                    break;
            }
            return retVal;
        }

        /// <summary>
        /// Empties only the catalogue pool. Hardware and behaviour enums in m_oDictSpecialTypes
        /// stay, as does the loaded document.
        /// </summary>
        public void ClearPool()
        {
            _pool.Clear();
        }

        #region State creation from XML states

        /// <summary>
        /// Gera uma coleção de estados a partir do Node Atributo
        /// Ja sabe que Attrib type se refere soh a um Enum
        /// </summary>
        /// <param name="attributeNode"></param>
        /// <returns></returns>
        private States pBuildAttributeStates(XmlNode attNode, ref State FirstState)
        {
            // The attribute element must contain one child with its own name, whose children are
            // the states. Each state child's text is its numeric value, and it may carry a
            // "Differential" attribute. If that inner element is missing, an empty States is
            // returned and FirstState is left unchanged.
            List<IState> states = new List<IState>();
            State state;
            XmlNode enumNode;

            string strId;
            string strVal;
            string strIsDifferential;

            Int16 iVal;
            byte factor;

            byte i = 0;

            // o elemento(única) que possui os filhos que representam os enums
            // possui o mesmo nome do elemento que representa o atributo
            // Exemplo
            //<SUPERVISOR>
            //<SUPERVISOR>
            //   <Default_Entry>1</Default_Entry>
            //</SUPERVISOR>
            //</SUPERVISOR>
            enumNode = attNode.SelectSingleNode(attNode.Name);

            // Se a estrutura é essa descrita a cima
            //############
            if (enumNode != null)
            {
                foreach (XmlNode node in enumNode.ChildNodes)
                {
                    strId = node.Name;
                    // Takes the first child's text, so each state element needs text content.
                    strVal = node.FirstChild.Value;
                    strIsDifferential = (node as XmlElement).GetAttribute("Differential");

                    // Values must fit Int16, and non-numeric text makes Int16.Parse throw.
                    iVal = Int16.Parse(strVal);
                    // The state's numeric text is also used as a catalogue ID: a value of 12 looks
                    // up "SNVT_12" to get that state's factor.
                    factor = GetFactor(strVal);

                    #region Definir estado inicial
                    // A separate AttributeState is made for the first entry so that it keeps
                    // document order after the list is sorted.
                    if (i == 0)
                        FirstState = new AttributeState(strId, iVal, factor, i, strIsDifferential);
                    #endregion

                    state = new AttributeState(strId, iVal, factor, i, strIsDifferential);

                    states.Add(state);

                    // The index is a byte, so it wraps back to 0 after 255 states.
                    i++;
                }
                // Ordena os estados pelo valor associado
                states.Sort();
            }
            // The states in the result were sorted by value just above.
            return new States(states);
        }

        #endregion

        #region Create States from XML
        /// <summary>
        /// Fill Up an Enumeration of States by the parseable 
        /// and not Parseable Nodes
        /// </summary>
        /// <param name="avalues"></param>
        /// <param name="node"></param>
        private States pBuildEnums(XmlNode node,
            eHwEnumType hwEnumType)
        {
            // Converts the element children of a hardware node into sorted states, and the parsing
            // depends on hwEnumType. For the text, minutes and channel/setup kinds the text may be
            // "number:extra", and only the number is kept. For the integer, coil, contact, ignore
            // and application-mode kinds the whole text is the value. Any other kind produces an
            // empty States.
            List<IState> states = new List<IState>();

         
            #region minutes and Text
            // The device's channel and setup tables (AIChannel, AISetup, ...) take the same form,
            // "number[:signals]", with the element name as the state name.
            if ((hwEnumType == eHwEnumType.TEXT) ||
                (hwEnumType == eHwEnumType.MINUTES) ||
                (hwEnumType == eHwEnumType.eAIChannel) || (hwEnumType == eHwEnumType.eAISetup) ||
                (hwEnumType == eHwEnumType.eAIFanSetup) || (hwEnumType == eHwEnumType.eAOChannel) ||
                (hwEnumType == eHwEnumType.eAOSetup) || (hwEnumType == eHwEnumType.eDIChannel) ||
                (hwEnumType == eHwEnumType.eDOChannel) || (hwEnumType == eHwEnumType.eRefrigerant))
            {
                State state;

                foreach (XmlNode hwTyEnum in node.ChildNodes)
                {
                    if (hwTyEnum is System.Xml.XmlElement)
                    {
                        string Name;
                        string value;
                        string numericValue;

                        Name = hwTyEnum.Name;
                        value = hwTyEnum.FirstChild.Value;

                        int iSearchFor;
                        // Example: "12:AI1" has its colon at index 5, so "12" is parsed. Text with
                        // no colon, or with the colon at index 0, is parsed whole, and ":5" then
                        // fails in Int16.Parse.
                        iSearchFor = value.IndexOf(":");
                        if (iSearchFor > 0)
                            numericValue = value.Substring(0, iSearchFor);
                        else
                            numericValue = value;

                        // The number must fit Int16; Int16.Parse throws on anything else.
                        Int16 iValue = Int16.Parse(numericValue);
                        state = new State(Name, iValue);
                        states.Add(state);
                    }
                }
            }
            else
            if ((hwEnumType == eHwEnumType.ENUM_INTEGER) ||
                (hwEnumType == eHwEnumType.IMMEDIATE_ENUM) ||
                (hwEnumType == eHwEnumType.COIL_TYPE) ||
                (hwEnumType == eHwEnumType.CONTACT_TYPE))
            {
                // These kinds hold plain integers as element text.
                pFillUpStates(states, node);
            }
            else
            if ((hwEnumType == eHwEnumType.IGNORE_ENUM) ||
                (hwEnumType == eHwEnumType.APPLICATION_MODE))
            {
                pFillUpStates(states, node);
            }

            #endregion
           
            // Sorting puts the states in value order, whatever the document order.
            states.Sort();
            return new States(states);
        }

        /// <summary>
        /// Appends one State per element child of node, named after the element and valued by its
        /// whole text parsed as Int16. Comments and whitespace nodes are skipped, and a non-numeric
        /// or out-of-range value throws.
        /// </summary>
        private void pFillUpStates(List<IState> innerStates,
      XmlNode node)
        {
            State state;
            Int16 iValue;

            foreach (XmlNode hwTyEnum in node.ChildNodes)
            {
                string Name;
                string strValue;
                if (hwTyEnum is System.Xml.XmlElement)
                {
                    Name = hwTyEnum.Name;
                    strValue = hwTyEnum.FirstChild.Value;
                    iValue = Int16.Parse(strValue);
                    state = new State(Name, iValue);
                    innerStates.Add(state);
                }
            }
        }

        #endregion

        #region SNVT XML Support

        /// <summary>
        /// Maps a native type to the constructor branch used by Build. As a side effect it writes
        /// into myType the width's min and max when the catalogue gave none, a fixed invalid value
        /// for both float kinds, and enum invalid and default values resolved to states. Values
        /// already present are kept.
        /// </summary>
        private eGenericType pGenericType(eNativeType en, MyType myType)
        {            
            #region retVal
            switch (en)
            {


                #region Numeric Types = Signed, Unsigned & Floats
                // The signed, unsigned and bitfield cases fill only min and max from Constants,
                // and leave the invalid value null when the catalogue has none.
                case eNativeType.SN1:
                    if (myType.oMaxVal == null)
                        myType.oMaxVal = new NumericValue(Constants.MAX_SN1);
                    if (myType.oMinVal == null)
                        myType.oMinVal = new NumericValue(Constants.MIN_SN1);

                    return eGenericType.Numeric;

                case eNativeType.SN2:
                    if (myType.oMaxVal == null)
                        myType.oMaxVal = new NumericValue(Constants.MAX_SN2);
                    if (myType.oMinVal == null)
                        myType.oMinVal = new NumericValue(Constants.MIN_SN2);


                    return eGenericType.Numeric;

                case eNativeType.SN4:
                    if (myType.oMaxVal == null)
                        myType.oMaxVal = new NumericValue(Constants.MAX_SN4);
                    if (myType.oMinVal == null)
                        myType.oMinVal = new NumericValue(Constants.MIN_SN4);


                    return eGenericType.Numeric;

                case eNativeType.UN1:
                    if (myType.oMaxVal == null)
                        myType.oMaxVal = new NumericValue(Constants.MAX_UN1);
                    if (myType.oMinVal == null)
                        myType.oMinVal = new NumericValue(Constants.MIN_UN1);


                    return eGenericType.Numeric;

                case eNativeType.UN2:
                    if (myType.oMaxVal == null)
                        myType.oMaxVal = new NumericValue(Constants.MAX_UN2);
                    if (myType.oMinVal == null)
                        myType.oMinVal = new NumericValue(Constants.MIN_UN2);


                    return eGenericType.Numeric;

                case eNativeType.UN4:
                    if (myType.oMaxVal == null)
                        myType.oMaxVal = new NumericValue(Constants.MAX_UN4);
                    if (myType.oMinVal == null)
                        myType.oMinVal = new NumericValue(Constants.MIN_UN4);


                    return eGenericType.Numeric;

                // The float kinds also fill a fixed invalid value when the catalogue gives none,
                // which the other numeric kinds do not.
                case eNativeType.ShortFloat:
                    if (myType.oMaxVal == null)
                        myType.oMaxVal = new NumericValue(Constants.MAX_SHORT_FLOAT);
                    if (myType.oMinVal == null)
                        myType.oMinVal = new NumericValue(Constants.MIN_SHORT_FLOAT);
                    if (myType.oInvalidVal == null)
                        myType.oInvalidVal = new NumericValue((double)32751 + 0x1);

                    return eGenericType.Numeric;

                case eNativeType.Float:
                    if (myType.oMaxVal == null)
                        myType.oMaxVal = new NumericValue(Constants.MAX_FLOAT);
                    if (myType.oMinVal == null)
                        myType.oMinVal = new NumericValue(Constants.MIN_FLOAT);
                    if (myType.oInvalidVal == null)
                        myType.oInvalidVal = new NumericValue(2.1391605760E9);

                    return eGenericType.Numeric;
                #endregion

                #region Bit fields types
                // Bitfield native types build a NumericType, not a StructType, and are bounded by
                // the BF limits.
                case eNativeType.BF1:
                    if (myType.oMaxVal == null)
                        myType.oMaxVal = new NumericValue(Constants.MAX_BF1);
                    if (myType.oMinVal == null)
                        myType.oMinVal = new NumericValue(Constants.MIN_BF1);

                    
                    return eGenericType.Numeric;

                case eNativeType.BF2:
                    if (myType.oMaxVal == null)
                        myType.oMaxVal = new NumericValue(Constants.MAX_BF2);
                    if (myType.oMinVal == null)
                        myType.oMinVal = new NumericValue(Constants.MIN_BF2);

                    return eGenericType.Numeric;

                case eNativeType.BF4:
                    if (myType.oMaxVal == null)
                        myType.oMaxVal = new NumericValue(Constants.MAX_BF4);
                    if (myType.oMinVal == null)
                        myType.oMinVal = new NumericValue(Constants.MIN_BF4);

                    return eGenericType.Numeric;
                #endregion

                #region Enum types
                // Catalogue numbers become enum values here, and when no invalid value was given,
                // one is looked up among the states.
                case eNativeType.Enumeration:
                    // InvalidValue and DefaultValue elements are read as numbers; an enum keeps
                    // them as the state of that value.
                    if (myType.oInvalidVal is NumericValue)
                    {
                        // Example: InvalidValue 255 with a state "Unknown"=255 becomes
                        // State("Unknown",255); if no state has that value, the name "Invalid" is
                        // used with the same value.
                        int invalid = (int)((NumericValue)myType.oInvalidVal).InternalValue;
                        myType.oInvalidVal = new EnumValue(new State(myType.states.GetStateName(invalid) ?? "Invalid", invalid));
                    }
                    // The default becomes the state holding that value. When no state matches, the
                    // EnumValue wraps whatever GetStateByValue returns for a miss.
                    if (myType.oDefaultVal is NumericValue)
                        myType.oDefaultVal = new EnumValue(myType.states.GetStateByValue((int)((NumericValue)myType.oDefaultVal).InternalValue));

                    //Setta o InvalidValue do tipo se não foi setado
                    
                    if (myType.oInvalidVal == null)
                    {
                        // A state named "Invalid" wins only if its value is above 0. Otherwise a
                        // state valued 255 is used under its own name, and if neither exists the
                        // invalid value stays null. For states {Off=0, On=1, Invalid=0}, the 0
                        // fails the test and the 255 lookup decides.
                        int value = -1;
                        string name = null;

                        IState state;

                        state = myType.states.GetStateByName("Invalid");
                        if (state != null)
                            value = state.Value;

                        state = myType.states.GetStateByValue(255);
                        if (state != null)
                            name = state.Name;

                        if (value > 0)
                            myType.oInvalidVal = new EnumValue( new State("Invalid", value));
                        else
                        if (name != null)
                            myType.oInvalidVal = new EnumValue(new State(name, 255));
                    }
                    return eGenericType.ENUM;
                #endregion

                #region Struct
                // Struct entries are reported as BITFIELD, so Build builds a StructType for them.
                case eNativeType.Struct:
                    return eGenericType.BITFIELD;
                #endregion

                #region Text
                case eNativeType.Textual:
                    return eGenericType.TEXT;
                #endregion

                #region User types
                // User, Invalid and the three N2_NUMERIC kinds all arrive here, and Build throws
                // for each of them.
                default:
                    return eGenericType.USER;
                #endregion
            }
            #endregion
        }

        /// <summary>
        /// Reads one catalogue element into a MyType record, or returns null when no element
        /// matches ID. It reads the Factor and N2Region attributes, then each known child element.
        /// It builds states or struct members at the moment the Type element is read, defaults the
        /// coefficients and forces enum size to 1.
        /// </summary>
        private MyType pGetTypeFromSNVT(string ID)
        {
            MyType oMyType = new MyType();
            XmlElement oRoot;
            XmlNode oSnvtNode;

            double INVALID = 0;
            double MIN_VAL = 0;
            double MAX_VAL = 0;
            double DEFAULT_VALUE = 0;

            oRoot = _oXmlDocument.DocumentElement;

            // ID is used as an XPath relative to the root, normally the full element name such as
            // "SNVT_Temp".
            oSnvtNode = oRoot.SelectSingleNode(ID);
            if (oSnvtNode == null)
                return null;

            foreach (XmlAttribute attr in oSnvtNode.Attributes)
            {
                if (attr.Name == XML_ATT_SNVT_FACTOR)
                    oMyType.factor = byte.Parse(attr.Value);
                else
                if (attr.Name == XML_ATT_SNVT_N2_REGION)
                    oMyType.N2Region = byte.Parse(attr.Value);
            }
            foreach (XmlNode node in oSnvtNode.ChildNodes)
            {
                if (node.NodeType == XmlNodeType.Element)
                {
                    if (node.Name == XML_ELEM_SNVT_NAME)
                        oMyType.name = node.FirstChild.Value;
                    else
                    if (node.Name == XML_ELEM_SNVT_NATIVE_TYPE)
                    {
                        // Parsing depends on element order here. pBuildFields adds each member's
                        // size to oMyType.size, so a Length element before Type is added to, while
                        // one after Type replaces the sum.
                        oMyType.nativeType = node.FirstChild.Value;
                        if (oMyType.nativeType == TYPE_ENUM)
                            oMyType.states = pBuildEnums(oSnvtNode);
                        else
                        if (oMyType.nativeType == TYPE_STRUCT)
                            oMyType.fields = pBuildFields(_oXmlDocument, oSnvtNode, oMyType);
                    }
                    else
                    if (node.Name == XML_ELEM_SNVT_SIZE)
                        oMyType.size = short.Parse(node.FirstChild.Value);
                    else
                    if (node.Name == XML_ELEM_SNVT_MEASUREMENT)
                        oMyType.measurement = node.FirstChild.Value;
                    else
                    if (node.Name == XML_ELEM_SNVT_UNITS)
                    {
                        // To avoid exceptions regarding empty units
                        if (node.FirstChild != null)
                            oMyType.units = node.FirstChild.Value;
                    }
                    else
                    if (node.Name == XML_ELEM_SNVT_BACNET_UNIT)
                        oMyType.bacnetUnit = node.FirstChild.Value;
                    else
                    if (node.Name == XML_ELEM_SNVT_A_COEF)
                        oMyType.ACoef = double.Parse(BaseConverter.FixDecimal(node.FirstChild.Value));
                    else
                    if (node.Name == XML_ELEM_SNVT_B_COEF)
                        oMyType.BCoef = double.Parse(BaseConverter.FixDecimal(node.FirstChild.Value));
                    else
                    if (node.Name == XML_ELEM_SNVT_C_COEF)
                        oMyType.CCoef = double.Parse(BaseConverter.FixDecimal(node.FirstChild.Value));
                    else
                    if (node.Name == XML_ELEM_SNVT_INVALID_VALUE)
                    {
                        // To avoid exceptions regarding empty units
                        if (node.FirstChild != null)
                        {
                            // The invalid value is always stored as a NumericValue at this stage;
                            // pGenericType later turns it into an EnumValue for enum types.
                            string stringAux = node.FirstChild.Value;
                            INVALID = double.Parse(BaseConverter.FixDecimal(stringAux));
                            oMyType.oInvalidVal = new NumericValue(INVALID);
                        }
                    }

                    else
                    if (node.Name == XML_ELEM_SNVT_MIN_VAL)
                    {
                        // To avoid exceptions regarding empty units
                        if (node.FirstChild != null)
                        {
                            string stringAux = node.FirstChild.Value;
                            // Min and max are set only when the element has text. An empty element
                            // leaves them null for pGenericType to fill from the width's limits.
                            MIN_VAL = double.Parse(BaseConverter.FixDecimal(stringAux));
                            oMyType.oMinVal = new NumericValue(MIN_VAL);
                        }
                    }
                    else
                    if (node.Name == XML_ELEM_SNVT_MAX_VAL)
                    {
                        // To avoid exceptions regarding empty units
                        if (node.FirstChild != null)
                        {
                            string stringAux = node.FirstChild.Value;
                            MAX_VAL = double.Parse(BaseConverter.FixDecimal(stringAux));

                            oMyType.oMaxVal = new NumericValue(MAX_VAL);
                        }
                    }
                    else
                    if (node.Name == XML_ELEM_SNVT_DEFAULT_VALUE)
                    {
                        // To avoid exceptions regarding empty units
                        if (node.FirstChild != null)
                        {
                            string strValue = node.FirstChild.Value;
                            
                            // Like the other values, the default is read as a number; for enums
                            // pGenericType maps it to the state with that value.
                            DEFAULT_VALUE = double.Parse(BaseConverter.FixDecimal(strValue));
                           
                            oMyType.oDefaultVal = new NumericValue(DEFAULT_VALUE);
                        }
                    }
                }
            }
            //COEff ACOEFF = Zero
            if (oMyType.ACoef == 0 && oMyType.CCoef == 0 && oMyType.BCoef == 0)
            {
                // The identity coefficients apply only when all three are zero. An entry that
                // gives only B_Coef=5 keeps A_Coef at 0.
                oMyType.ACoef = 1.0;
                oMyType.BCoef = 0.0;
                oMyType.CCoef = 0.0;
            }

            //Enum Especial= Sempre 1
            if (oMyType.nativeType == TYPE_ENUM)
                oMyType.size = 1;
            // Enum sizes were forced to 1 just above, overriding any Length element.
            return oMyType;
        }

        /// <summary>
        /// Builds the member list of a struct entry from its Fields children. Each member's type
        /// comes from Build on "SNVT_&lt;text&gt;&amp;&lt;member name&gt;", is tagged with the
        /// member name and has its size added to t.size. A single MyType is reused for every
        /// member, holding only the current name, size and native type.
        /// </summary>
        private Types pBuildFields(XmlDocument doc, XmlNode snvtNode, MyType t)
        {
            MyType fieldType = new MyType();
            List<IType> types = new List<IType>();
            Type type;
            string STRUCT_ID;
            eNativeType n;
            XmlNode xnode;

            foreach (XmlNode innerNode in snvtNode.ChildNodes)
            {
                if (innerNode.Name == XML_ELEM_SNVT_FIELDS)
                {
                    foreach (XmlNode fieldNode in innerNode.ChildNodes)
                    {
                        if (fieldNode.NodeType == XmlNodeType.Element)
                        {
                            fieldType.name = fieldNode.Name;
                            fieldType.size = 0;

                            // The member's text names its type without prefix: <Inlet>Temp</Inlet>
                            // resolves to element "SNVT_Temp".
                            STRUCT_ID = "SNVT_" + fieldNode.FirstChild.Value;

                            xnode = doc.DocumentElement.SelectSingleNode(STRUCT_ID);

                            // A member type without a Length starts at size 0 and later takes the
                            // built type's Length.
                            if (xnode.SelectSingleNode(XML_ELEM_SNVT_SIZE) != null)
                            {
                                fieldType.size = Int16.Parse(
                                    xnode.SelectSingleNode(XML_ELEM_SNVT_SIZE).FirstChild.Value);
                            }
                            fieldType.nativeType = xnode.SelectSingleNode(XML_ELEM_SNVT_NATIVE_TYPE).FirstChild.Value;

                            n = GetNativeType(fieldType.nativeType, fieldType.size);
                            // Enum members always count as 1 byte, whatever Length says.
                            if (n == eNativeType.Enumeration)
                                fieldType.size = 1;

                            #region Carregar e setar o Field com o nome para depois o delimited generics saber pegar certinho no DefaultValues
                            try
                            {
                                // The "&name" suffix gives each pairing of member type and member
                                // name its own pooled instance. setFieldName then changes only
                                // that instance, not the plain type cached under "SNVT_Temp".
                                type = (Type)Build(STRUCT_ID + "&" + fieldType.name);
                                if (fieldType.size == 0)
                                    fieldType.size = (Int16)type.Length;
                                type.setFieldName(fieldType.name);
                                types.Add(type);
                                // Accumulates into the parent's size. The total survives only if
                                // the parent's Length element came before its Type element.
                                t.size += fieldType.size;
                            }
                            catch (InvalidOperationException e)
                            {
                                // Only InvalidOperationException is rewrapped; a TypesException
                                // thrown by the nested Build passes through unchanged.
                                throw new TypesException(e.Message);
                            }
                            #endregion
                        }
                    }
                }
            }
            return new Types(types);
        }

        /// <summary>
        /// Reads the Enums children of a catalogue element as states, in document order and
        /// unsorted, unlike the hardware overload. Each value must be 0..255 for Convert.ToByte,
        /// and an entry with no Enums element yields an empty States.
        /// </summary>
        private States pBuildEnums(XmlNode oSnvtNode)
        {
            List<IState> states = new List<IState>();
            State state;

            string strId;
            byte bytVal;

            foreach (XmlNode innerNode in oSnvtNode.ChildNodes)
            {
                if (innerNode.Name == XML_ELEM_SNVT_ENUMS)
                {
                    foreach (XmlNode node in innerNode.ChildNodes)
                    {
                        strId = node.Name;
                        bytVal = Convert.ToByte(node.FirstChild.Value);

                        state = new State(strId, bytVal);

                        states.Add(state);
                    }
                }
            }
            return new States(states);
        }

        /// <summary>
        /// Intermediate record that pGetTypeFromSNVT fills and pGenericType completes. Strings
        /// start empty and numbers at 0, while a null value field means the catalogue gave no such
        /// element.
        /// </summary>
        private class MyType
        {
            public string name = "";
            public string nativeType = "";
            public string measurement = "";
            public string units = "";
            public string bacnetUnit = "";
            public byte N2Region;
            public byte factor;

            public States states;
            public Types fields;
            public short size;
            
            public Value oMinVal;
            public Value oMaxVal;
            public double ACoef;
            public double BCoef;
            public double CCoef;
            public Value oInvalidVal;
            public Value oDefaultVal;
        }
        #endregion
        #endregion
    }
}
