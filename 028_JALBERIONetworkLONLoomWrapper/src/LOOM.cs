/*
 * Decodes and encodes raw byte payloads of LON network variables (NV) and configuration property
 * types (CpT) through NLX converters, exposing them as IJCIType and IJCIValue objects.
 * NLXSynchroValue holds a decoded tree of StructuredValues and one NLX.Converter per thread, all
 * guarded by a single static lock on the converter table. NLXType wraps one NLXSynchroValue built
 * from a zero-filled buffer so that its structure, category and field metadata can be read.
 * NLXFieldType addresses a nested field by an index path into that root, and NLXValue pairs a root
 * type with a concrete byte buffer. Reads and writes re-decode the buffer into the shared tree,
 * edit a field and re-encode the whole tree.
 */
using System;
using System.Collections;
using JALBERIO.Common;
using JALBERIO.Network;
using NLX;
using JALBERIO.FXCommProN2.Server.Interfaces;
namespace JALBERIO.Network.LON.LoomWrapper
{
	#region [NLXSynchroValue]
	/// <summary>
	/// Summary description for Synchro class of NLXType.
	/// </summary>
	/// 
	internal class NLXSynchroValue
	{
        /// <summary>
        /// Once the per-thread table holds more than this many converters, the next new thread
        /// closes and drops them all before adding its own.
        /// </summary>
        private const int MAX_CONVERTERS = 20;
        private const string DEFAULT_CATALOG_PATH = @"C:\Program Files\Newron System\LOOM\types";
        private const string CATALOG_FILE = @"LDRF.CAT";
		/// <summary>
		/// Shared by every instance. It stays null until a converter is first created or the
		/// CatalogPath setter is called.
		/// </summary>
		private static string	_catalogPath;
        
        /// <summary>
        /// Set when decoding fails or the program ID scope is unknown. Most members then return
        /// null, 0 or UNKNOWN instead of touching _nlxValue.
        /// </summary>
        private bool                        _bReducedTypeInfo = false;
		private int							_typeIndex;
		private string						_programID;
		private int							_typeScope;
		private int							_nvLonIndex;
		private int							_nvLonType;
        private NLX.Converter.FieldType     _fieldType;
        /// <summary>
        /// Maps a thread hash code to that thread's NLX.Converter. Every instance also locks this
        /// object to guard its own _nlxValue, so it acts as one global lock across all instances.
        /// </summary>
        private static Hashtable            _converters = new Hashtable();
        /// <summary>
        /// Decoded tree of the last payload passed through getNLXValue. It is overwritten on each
        /// read or write, so it is only meaningful inside the lock that decoded it.
        /// </summary>
        internal NLX.Converter.StructuredValues      _nlxValue;

        /// <summary>
        /// Nv type indexes that category reports as TEXTUAL before any decoded information is
        /// consulted.
        /// </summary>
        public const int SNVT_str_asc =  36;
        public const int SNVT_str_int =  37;
        public const int SNVT_char_asc =  7;   

		//translates NLX.Converter.Fields from NLXType class
		public NLXSynchroValue (NLX.Converter.FieldType fieldType, int typeIndex,
			string programID, int typeScope, int nvLonIndex, int nvLonType, 
			byte[] payload)
		{
			// Every identifier is stored first because getNLXValue reads these fields to choose
			// which converter overload to call.
			_fieldType = fieldType;
			_typeIndex = typeIndex;
			_programID = programID;
			_typeScope = typeScope;
			_nvLonIndex = nvLonIndex;
			_nvLonType = nvLonType;

            // myConverter and getNLXValue must be called while this lock is held.
            lock (_converters)
            {
                try
                {
                    // The flag is cleared before decoding because getNLXValue may itself set it to
                    // true, returning null for an unknown program ID scope, without throwing.
                    _bReducedTypeInfo = false;
                    _nlxValue = getNLXValue (payload);
                }
                catch
                {
                    // Any exception from the converter leaves the instance in reduced mode and
                    // does not propagate to the caller.
                    _bReducedTypeInfo = true;
                }
            }
		}

        //this constructor cannot be used for CP types that size is inherited (like SNVT_str_asc)
        public NLXSynchroValue ( NLX.Converter.FieldType fieldType,
		int typeIndex,
		byte[] payload)
        {
            // Only the field type is stored. Decoding uses the plain overload with no program ID,
            // scope or NV index.
            _fieldType = fieldType;
            lock (_converters)
            {
                try
                {
                    // The flag is set only after GetValue returns, so a throw skips that line and
                    // falls through to the catch.
                    _nlxValue = myConverter.GetValue(fieldType, typeIndex, payload);
                    _bReducedTypeInfo = false;
                }
                catch
                {
                    _bReducedTypeInfo = true;
                }
            }
        }

		/// <summary>
		/// Writes the string into the first item of the current tree and encodes the whole tree. In
		/// a multi-field struct, the other fields keep whatever values were last decoded.
		/// </summary>
		public byte[] getRawDataFromString(string valueAsString) //whole struct
		{
			lock (_converters)
			{
                if (_bReducedTypeInfo) return null;
				// If the converter cannot parse the string, the exception propagates to the
				// caller.
				_nlxValue[0].Value = valueAsString;
				return myConverter.SetValue(_nlxValue);
			}
		}

        /// <summary>
        /// Decodes currData into the shared tree, replaces the field at the index path, and
        /// re-encodes everything. The result is a new buffer in which only that field differs from
        /// currData.
        /// </summary>
        public byte[] updateField (byte[] currData, int[] indexes, string fieldValue)
        {
            lock (_converters)
            {
                if (_bReducedTypeInfo) return null;
                // The tree must reflect currData before the field is edited. Otherwise the other
                // fields would come from an earlier payload.
                _updateNLXValue (currData);
                NLX.Converter.StructuredValue field = getNLXField(indexes);
                field.Value = fieldValue;
                return myConverter.SetValue(_nlxValue);
            }
        }

		/// <summary>
		/// Walks the index path one level at a time. For {2,0} it takes _nlxValue[2], steps into
		/// its Items, and returns Items[0]. A null or empty path yields _nlxValue[0]. Callers hold
		/// the lock.
		/// </summary>
		public NLX.Converter.StructuredValue getNLXField (int[] indexes)
		{
            if (_bReducedTypeInfo) return null;

            NLX.Converter.StructuredValues nlxValues = _nlxValue;
			if (indexes == null || indexes.Length == 0) return nlxValues[0];

			NLX.Converter.StructuredValue field = null;
			// Every index except the last moves one level down. An out-of-range index, or stepping
			// into null Items, throws from the collection access.
			for (int i=0; i < indexes.Length; i++)
			{
				field = nlxValues[indexes[i]];
				if (i < indexes.Length - 1)
				{
					nlxValues = field.Items;
				}
			}

			return field;
		}

		/// <summary>
		/// Returns Min of the field at the path. It does no reduced-mode check of its own, so
		/// getNLXField returns null there and the .Min access throws.
		/// </summary>
		public double getMinForField (int[] indexes)
		{
			return getNLXField (indexes).Min;
		}

		public double getMaxForField (int[] indexes)
		{
			return getNLXField (indexes).Max;
		}

		/// <summary>
		/// Walks the same path as getNLXField but returns the collection that holds the last
		/// indexed item, not the item. For {2,0} it returns _nlxValue[2].Items, and for an empty
		/// path it returns the root collection.
		/// </summary>
		private NLX.Converter.StructuredValues getNLXStructField (int[] indexes)
		{
			NLX.Converter.StructuredValues nlxValues = _nlxValue;
			if (indexes == null || indexes.Length == 0) return nlxValues;

			NLX.Converter.StructuredValue nlxValue = null;
			for (int i=0; i < indexes.Length; i++)
			{
				nlxValue = nlxValues[indexes[i]];
				if (i < indexes.Length - 1)
				{
					nlxValues = nlxValue.Items;
				}
			}

			return nlxValues;
		}

		/// <summary>
		/// True when every item in the collection from getNLXStructField has exactly the unit
		/// string "8-bit ASCII character". An empty collection also yields true.
		/// </summary>
		public bool isStructWithCharFieldsOnly (int[] indexes)
		{
			NLX.Converter.StructuredValues structValues = getNLXStructField (indexes);

			if (structValues == null) return false;
			foreach (NLX.Converter.StructuredValue item in structValues)
			{
				if (!item.UnitOfMeasure.Equals("8-bit ASCII character")) 
					return false;
			}

			return true;
		}

        /// <summary>
        /// True only for standard scope 0 and type index 27. getNLXValue then decodes with the NV
        /// index and type so the converter can take the size from that NV.
        /// </summary>
        private static bool isCPSizeInherited (int typeScope, int typeIndex)
		{
			return (typeScope == 0 && typeIndex == 27);
		}

		#region [NLXSynchroValue Interface]
		/// <summary>
		/// Categories are decided in this order: textual Nv indexes win even in reduced mode, then
		/// reduced mode gives UNKNOWN, then more or fewer than one root item gives STRUCT, then a
		/// single item is ENUM if it has enums and NUMERIC otherwise.
		/// </summary>
		public TypeCategory category
		{
			get
			{
                TypeCategory tc;
                lock (_converters)
                {
                    if (_fieldType == NLX.Converter.FieldType.Nv && 
                        (_typeIndex == SNVT_str_asc ||
                         _typeIndex == SNVT_str_int ||
                         _typeIndex == SNVT_char_asc))
                    {
                        tc = TypeCategory.TEXTUAL;
                    }
                    else
                        if (_bReducedTypeInfo)
                        {
                            tc = TypeCategory.UNKNOWN;
                        }
                        else
                        {
                            // A root with exactly one item is a scalar. Anything else, including
                            // zero items, is reported as a struct.
                            if (_nlxValue.Count != 1) //big struct
                            {
                                tc = TypeCategory.STRUCT;
                            }
                            else
                            {
                                if (_nlxValue[0].Enums == null) //NumericRange
                                {
                                    tc = TypeCategory.NUMERIC;
                                }
                                else
                                {
                                    tc = TypeCategory.ENUM;
                                }
                            }
                        }
                }
                return tc;
			}
		}

		/// <summary>
		/// Maps the converter field type onto the network enum. Any field type other than CpT or Nv
		/// throws.
		/// </summary>
		public NetworkVarType netVarType
		{
			get
			{
				switch (_fieldType)
				{
					case (NLX.Converter.FieldType.CpT):
						return NetworkVarType.CP;
					case (NLX.Converter.FieldType.Nv):
						return NetworkVarType.NV;
					default:
						throw new Exception ("CODE ERROR");
				}
			}
		}

		//fields Count of main struct
		public int fieldsCount
		{
			// Reads category, which takes the lock. Monitor locks are re-entrant, so this also
			// works when called from inside getFieldsCount while the lock is held.
			get
			{
				switch (category)
				{
					case (TypeCategory.STRUCT):
					case (TypeCategory.UNSUPPORTED):
						return _nlxValue.Count;
					default:
						return 0;
				}
			}
		}

		/// <summary>
		/// Returns the number of child items of the field at the path. It returns 0 for a scalar
		/// field or in reduced mode, and the root count for an empty path.
		/// </summary>
		public int getFieldsCount(int[] indexes)
		{
			//fields Count of given field. Returns 0 if field is not struct
            lock (_converters)
            {
                if (_bReducedTypeInfo) return 0;
                if (indexes == null || indexes.Length == 0) return fieldsCount;

                NLX.Converter.StructuredValue field = getNLXField(indexes);

                // Leaf fields have null Items, which the code treats as zero children.
                return field.Items == null ? 0 : field.Items.Count;
            }
		}

		/// <summary>
		/// Throws if the field at the path has no enum list, because Enums is null for non-enum
		/// fields.
		/// </summary>
		public int getEnumFieldCount(int[] indexes)
		{
            lock (_converters)
            {
                if (_bReducedTypeInfo) return 0;
                
                NLX.Converter.StructuredValue field = getNLXField(indexes);

                return field.Enums.Count;
            }
		}

        /// <summary>
        /// Builds a name/value pair from the enumIndex-th entry of the field's enum list. An
        /// out-of-range enumIndex throws from the collection.
        /// </summary>
        public IEnumState getEnumFieldState(int[] indexes, int enumIndex)
		{
            lock (_converters)
            {
                if (_bReducedTypeInfo) return null;

                NLX.Converter.StructuredValue field = getNLXField(indexes);

                NLX.Converter.EnumValue enumValue = field.Enums[enumIndex];

                return new EnumState(enumValue.Name, enumValue.Value);
            }
		}

		public string getFieldName(int[] indexes)
		{
			//return the field's name
            lock (_converters)
            {
                if (_bReducedTypeInfo) return null;
                
                // An empty path returns the name of the root collection rather than of its first
                // item, unlike getNLXField.
                if (indexes == null || indexes.Length == 0) return _nlxValue.Name; //root struct

                NLX.Converter.StructuredValue field = getNLXField(indexes);

                return field.Name;
            }
		}

		/// <summary>
		/// Classifies a single field from its own metadata. Child items mean STRUCT, otherwise an
		/// enum list means ENUM, otherwise NUMERIC. TEXTUAL is never returned for a field.
		/// </summary>
		public TypeCategory getFieldCategory(int[] indexes)
		{
            lock (_converters)
            {
                if (_bReducedTypeInfo) return TypeCategory.UNKNOWN; 

                NLX.Converter.StructuredValue field = getNLXField(indexes);

                TypeCategory tc;
                if (field.Items !=null)         //complex struct type
                    tc = TypeCategory.STRUCT;
                else if (field.Enums != null)   //state list scalar
                    tc = TypeCategory.ENUM;
                else                            //number scalar
                    tc = TypeCategory.NUMERIC;

                return tc;
            }
		}

        /// <summary>
        /// Decodes rawData into the shared tree and formats the field at the path. bRich uses the
        /// converter's own ToString; otherwise the raw Value is formatted.
        /// </summary>
        public string getValueAsString(byte[] rawData, int[] indexes, bool bRich)
        {
            lock (_converters)
            {
                // Without type info, only the root can be shown, as a hex dump of the bytes. Any
                // field path gives null.
                if (_bReducedTypeInfo)
                {
                    if (indexes == null || indexes.Length == 0)
                        return AsciiByteConverter.bytes2HexAscii(rawData);
                    else
                        return null;
                }

                // Re-decoding here is what makes the result depend on rawData rather than on
                // whatever payload was decoded last.
                _updateNLXValue (rawData);

                NLX.Converter.StructuredValue field = getNLXField(indexes);

                if (bRich)
                    return field.ToString();
                else
                {
                    object val = field.Value;
                    // A NaN double is reported as the text "Invalid" instead of double.ToString's
                    // NaN text.
                    if (val is Double)
                    {
                        double dVal = Convert.ToDouble(val);
                        if (double.IsNaN(dVal))
                            return "Invalid";

                        return dVal.ToString();
                    }
                    else
                        return field.Value.ToString();
                }
            }
        }

		//user must not modify this value!!!
        public NLX.Converter.StructuredValue getStructuredValue(byte[] rawData, int[] indexes)
        {
            // Decodes into a fresh, separate instance so the caller's result is unaffected by
            // later decodes of this instance's shared tree. The constructor takes the lock itself.
            if (_bReducedTypeInfo) 
                return null;
            NLXSynchroValue sv = new NLXSynchroValue(_fieldType, _typeIndex,
                _programID, _typeScope, _nvLonIndex, _nvLonType, rawData);

            return sv.getNLXField(indexes);
        }

        /// <summary>
        /// In reduced mode the old tree, possibly null, is left untouched.
        /// </summary>
        private void _updateNLXValue (byte[] rawData)
        {
            if (_bReducedTypeInfo) 
                return;

            _nlxValue = getNLXValue (rawData);
        }

        //call from only a lock context 
        private NLX.Converter.StructuredValues getNLXValue (byte[] payBytes)
		{
			// Chooses the converter overload from the stored identifiers. Scoped program types
			// need a program ID the converter knows, while scope 0 may use the inherited-size
			// path.
			NLX.Converter.StructuredValues nlxValue;
            // A program ID with a non-zero scope marks a manufacturer-scoped type. Without a known
            // catalog entry, it is flagged reduced and returns null without throwing.
            if (_programID != null && _typeScope != 0) //is a not standard program type
            {
                if (myConverter.IsAKnownProgramIDScope(_programID, _typeScope))
                    nlxValue = myConverter.GetValue(_fieldType, _typeIndex, _programID, _typeScope, payBytes);
                else
                {
                    _bReducedTypeInfo = true;
                    nlxValue = null;
                }
            }
            else
            {
                // The inherited-size overload is used only for a CpT whose scope and index match
                // isCPSizeInherited and whose NV index is set. The -1 passed by the short NLXType
                // constructor excludes this path.
                if (_fieldType == NLX.Converter.FieldType.CpT &&
                    isCPSizeInherited(_typeScope, _typeIndex) && 
                    _nvLonIndex != -1)
                {
                    nlxValue = myConverter.GetValue (_programID, _typeScope,
                        _typeIndex, _nvLonType, _nvLonIndex, payBytes);
                }
                else
                    nlxValue = myConverter.GetValue (_fieldType, _typeIndex, payBytes);
            }

            return nlxValue;
        }

		public int typeIndex
		{
			get
			{
				return _typeIndex;
			}
		}

        /// <summary>
        /// Builds a raw buffer for a textual type index. Any other index throws.
        /// </summary>
        public static byte[] MakeRawDataForTextual (string valueAsString, int typeIndex)
        {
            byte[] rawData;

            switch (typeIndex)
            {
                case SNVT_str_asc:
                    // For SNVT_str_asc, at most 30 characters are copied into 31 bytes, so at
                    // least the last byte stays zero as a terminator. Each char keeps only its low
                    // 8 bits, for example "Hi" becomes 0x48 0x69 and then 29 zero bytes.
                    rawData = new byte[31]; //".nxMaxStringLength is 31"
                    if (valueAsString.Length > 30) 
                        valueAsString = valueAsString.Substring(0, 30);

                    for (int i = 0; i < valueAsString.Length; i++)
                    {
                        rawData[i] = (byte)valueAsString[i];
                    }
                    break;
                case SNVT_str_int:
                    rawData = new byte[31]; //".nxMaxStringLength is 31"
                    break;
                case SNVT_char_asc:
                    rawData = new byte[1];
                    break;
                default:
                    throw new Exception("unsupported type");
            }
            return rawData;
        }

        /// <summary>
        /// Converts the boxed Value to double for double, float, int or numeric string types.
        /// Strings go through double.Parse with the current culture, and any other boxed type
        /// throws.
        /// </summary>
        public static double FieldToDouble (NLX.Converter.StructuredValue field)
        {
            object val = field.Value;
            if (val is Double)
                return (Double)val;
            if (val is float)
                return (float)val;
            if (val is int)
            {
                int iVal = (int)val;
                return iVal;
            }
            if (val is string)
            {
                double d1 = double.Parse ((string)val);
                return d1;
            }

            throw new Exception ("Unexpected type");
        }

        /// <summary>
        /// Finds the first zero byte and, for SNVT_str_asc, returns the bytes before it wrapped in
        /// double quotes. For example 0x48 0x69 0x00 gives null_pos 2, a 4-char array, and the
        /// result "Hi" in quotes.
        /// </summary>
        public static string MakeString (byte[] rawData, int typeIndex)
        {
            int null_pos = -1;
            for (int i = 0; i < rawData.Length; i++)
            {
                if (rawData[i] == 0) 
                {
                    null_pos = i;
                    break;
                }
            }

            string result;
            switch (typeIndex)
            {
                // The array holds the null_pos characters plus two quote characters, one at each
                // end.
                case SNVT_str_asc:
                    char [] chars = new char [null_pos + 2];
                    chars[0] = '"';
                    chars[chars.Length - 1] = '"';
                    for (int i = 0; i < null_pos; i++)
                    {
                        chars[i+1] = (char) rawData[i];
                    }
                    result = new string (chars);
                    break;
                case SNVT_str_int:
                    result = "TO BE DONE";
                    break;
                case SNVT_char_asc:
                    result = "TO BE DONE";
                    break;
                default:
                    result = "unsupported string format";
                    break;
            }

            return result;
        }

        /// <summary>
        /// Returns the standard name of a textual type index, or a fixed message for any other
        /// index.
        /// </summary>
        public static string MakeStringSNVTName(int typeIndex)
        {
            switch (typeIndex)
            {
                case SNVT_str_asc:
                    return "SNVT_str_asc";
                case SNVT_str_int:
                    return "SNVT_str_int";
                case SNVT_char_asc:
                    return "SNVT_char_asc";
                default:
                    return "unsupported string SNVT type";
            }
        }
		#endregion

        //call from only a lock context 
        private static NLX.Converter myConverter
        {
            // Returns the converter for the calling thread, creating it on first use. The check is
            // greater than MAX_CONVERTERS, so the table can reach 21 entries; the 22nd new thread
            // clears it and leaves one entry.
            get
            {   
                // The thread's hash code is the table key, so converters are reused per thread and
                // not shared between threads.
                int threadID = System.Threading.Thread.CurrentThread.GetHashCode();
                NLX.Converter converter = (NLX.Converter)_converters[threadID];
                if (converter == null)
                {
                    converter = _createConverter();
                    // Clearing closes converters that other threads may have cached. Those threads
                    // simply create new ones on their next call, because each lookup goes back to
                    // the table.
                    if (_converters.Count > MAX_CONVERTERS) _clearConverters();
                    _converters.Add(threadID, converter);
                }

                return converter;
            }
        }

        //call from only a lock context 
        private static NLX.Converter _createConverter()
        {
            // When no catalog path has been set, the default catalog path is used.
            if (_catalogPath == null)
            {
                _catalogPath = DEFAULT_CATALOG_PATH;
            }
            // Passes the CatalogPath property, which returns the value just assigned. The catalog
            // file name and the Neuron unit format are the same for every converter.
            return new NLX.Converter(CatalogPath, CATALOG_FILE, Converter.UnitFormats.Neuron);
        }

        /// <summary>
        /// Setting a new path closes every existing converter, so the next myConverter call builds
        /// one against the new catalog. Setting the same value does nothing.
        /// </summary>
        public static string CatalogPath
		{
			get
			{
                return _catalogPath;
			}
			set
			{
				if (_catalogPath != value)
				{
                    _catalogPath = value;
                    _clearConverters(); //all converters are obsolete
				}
			}
		}

        //call from only a lock context 
        private static void _clearConverters()
        {
            // Each converter is closed before the table is emptied, so no converter remains both
            // dropped and open.
            if (_converters != null)
            {
                foreach (DictionaryEntry entry in _converters)
                {
                    Converter converter = entry.Value as Converter;
                    if (converter != null)
                        converter.Close();
                }
                _converters.Clear(); //all converters are cleaned
            }
        }

    } //ends class NLXSynchroValue
	#endregion

	#region [NLXType]
	/// <summary>
	/// Summary description for NLXType.
	/// </summary>
	internal class NLXType : IJCIType
	{
		/// <summary>
		/// Label strings used as the left column of the Details rows, and as a message text.
		/// </summary>
		public const string STR_NO_NAME = "NO NAME";
		public const string STR_VALUE = "Value";
		public const string STR_RAW_VALUE = "Raw Value";
		public const string STR_MIN = "Min";
		public const string STR_MAX = "Max";
		public const string STR_UNIT = "Unit of Measure";
		public const string STR_TYPENAME = "TypeName";
		public const string STR_NAME = "Name";
		public const string STR_SNVT_TYPE = "SNVT type";
		public const string STR_TYPE_INDEX = "TypeIndex";
		public const string STR_FIELD_INDEX = "Field Index";
		public const string STR_DIRECTION = "Direction";
		public const string STR_TEXTUAL = "Textual";
        public const string STR_TEXTUAL_ACTUAL_LENGTH = "Current length";
		public const string STR_RAW_VALUE_LEN = "RawDataLen";
		public const string STR_NOTYPEINFO = "No type info";
		public const string STR_NO_VALUE = "No value";
		public const string STR_NOTYPEINFO_DETAILS = "verify your catalog settings";
		public const string STR_INVALID = "Invalid";

		/// <summary>
		/// Byte length of a whole root payload. NLXFieldType checks buffers against it and builds
		/// zero buffers of this size.
		/// </summary>
		private int							_rawDataLen;
		/// <summary>
		/// Internal so that NLXFieldType and NLXValue can reach the shared decoder directly.
		/// </summary>
		internal NLXSynchroValue			_nlxSynchroValue;

        //uses with not scoped types
        public NLXType (NLX.Converter.FieldType fieldType,
			int typeIndex, string programID, int typeScope, int rawDataLen,
			int nvLonIndex, int nvLonType)
		{
			// The type is decoded from an all-zero buffer of the payload length. This is only
			// needed to learn the structure, names, enums and ranges.
			_rawDataLen = rawDataLen;
			byte [] dummyRawData = new byte [_rawDataLen];
			_nlxSynchroValue = new NLXSynchroValue (fieldType, typeIndex, 
				programID, typeScope, nvLonIndex, nvLonType, dummyRawData);
		}

		//use only if true index can not be setted (if unknown type, file not exists)
		public NLXType (Converter.FieldType fieldType, 
			int typeIndex, string programID, int typeScope, int rawDataLen)
            :this (fieldType, typeIndex, programID, typeScope, rawDataLen, -1, 0)
		{
		}

		/// <summary>
		/// Wraps rawData as given, with no length or type check.
		/// </summary>
		public IJCIValue createInstance (byte [] rawData)
		{
			return new NLXValue (this, rawData);
		}

		/// <summary>
		/// Textual types are built byte by byte. Every other type writes the string into the
		/// decoded root and encodes it, and reduced mode makes that return null, which is turned
		/// into an exception.
		/// </summary>
		public IJCIValue createInstance (string valueAsString)
		{
            if (this.category == TypeCategory.TEXTUAL)
            {
                byte[] rawData = NLXSynchroValue.MakeRawDataForTextual(valueAsString, this.typeIndex);
                return new NLXValue(this, rawData);
            }
            byte[] rawFromString = _nlxSynchroValue.getRawDataFromString(valueAsString);
            if (rawFromString == null)
                throw new Exception(STR_NOTYPEINFO);
            return createInstance(rawFromString);
        }

		/// <summary>
		/// Only for numeric roots: the converter's max is formatted as text and parsed back through
		/// createInstance(string) to get an encoded buffer.
		/// </summary>
		public IJCIValue Max
		{
			get 
			{ 
				if (this.category == TypeCategory.NUMERIC)
				{
					return this.createInstance (_nlxSynchroValue.getMaxForField (null).ToString());
				}
				
				return null;
			}
		}

        public IJCIValue Min
        {
			get 
			{ 
				if (this.category == TypeCategory.NUMERIC)
				{
					return this.createInstance (_nlxSynchroValue.getMinForField (null).ToString());
				}
				
				return null;
			}
        }

		/// <summary>
		/// Types are compatible only when their type indexes are equal. Program ID, scope and
		/// length are not compared.
		/// </summary>
		public bool CanCastTo (IJCIType targetType)
		{
			return (_nlxSynchroValue.typeIndex == targetType.typeIndex);
		}

		public string Name
		{
			get { return _nlxSynchroValue.getFieldName (null); } //root
		}

		public TypeCategory category //root category
		{
			get 
			{
				return _nlxSynchroValue.category;
			}
		}

        public int typeIndex
		{
			get
			{
				return _nlxSynchroValue.typeIndex;
			}
		}

		/// <summary>
		/// The null path tells the collection to read the root's enum list. Null is returned for
		/// any non-enum root.
		/// </summary>
		public IEnumStateCollection EnumsStates //root
		{
			get 
			{
				if (category != TypeCategory.ENUM) //root
					return null;
				return new NLXEnumStateCollection (this, null);
			}
		}

        /// <summary>
        /// Field paths start here with a single index. Deeper paths are added by
        /// NLXFieldType.getField.
        /// </summary>
        public IJCIType getField (int index)
        {
            return new NLXFieldType (this, new int[] {index});
        }

		public int rawDataLen
		{
			get 
			{ 
				return _rawDataLen; 
			}
		}

		public int fieldsCount
		{
			get 
			{ 
				return _nlxSynchroValue.fieldsCount;
			}
		}

		/// <summary>
		/// An empty path is handled here so the category-based root count is used. Otherwise it
		/// counts the children of the addressed field.
		/// </summary>
		public int getFieldsCount (int [] indexes)
		{
			//fields Count of given field. Returns 0 if field is not struct
			if (indexes == null || indexes.Length == 0) //root
				return this.fieldsCount;

			return _nlxSynchroValue.getFieldsCount (indexes);
		}

		public int getEnumFieldCount (int [] indexes)
		{
			return _nlxSynchroValue.getEnumFieldCount (indexes);
		}

		public TypeCategory getFieldCategory (int [] indexes)
		{
			return _nlxSynchroValue.getFieldCategory (indexes);
		}

		public string getFieldName (int [] indexes)
		{
			return _nlxSynchroValue.getFieldName (indexes);
		}

		/// <summary>
		/// Every field of the type reports the root's type index.
		/// </summary>
		public int getFieldsTypeIndex (int [] indexes)
		{
			//typeIndex of NLX Type is the same for all fields.
			return this.typeIndex;
		}

		/// <summary>
		/// Checks the items of the root collection, because a null path selects it.
		/// </summary>
		public bool isStructWithCharFieldsOnly()
		{
			return _nlxSynchroValue.isStructWithCharFieldsOnly (null);
		}
	}
	#endregion

	#region [NLXFieldType]
	/// <summary>
	/// Represents a IJCIType for a Field of a compound (struct) NLXType
	/// </summary>
	internal class NLXFieldType: IJCIType //immutable
	{
		/// <summary>
		/// The root owns the decoder; this type only adds the path within it.
		/// </summary>
		private NLXType		_rootType;
		private int[]		_indexes;

		/// <summary>
		/// The path array is stored without copying. getField always builds a new array, so paths
		/// created there are not shared.
		/// </summary>
		public NLXFieldType (NLXType rootType, int[] indexes)
		{
			_rootType = rootType;
			_indexes = indexes;
		}

		public IJCIValue createInstance (byte[] rawData)
		{
			// A field value is always backed by a full root buffer, so the length must equal the
			// root's rawDataLen.
			if (rawData == null || rawData.Length != _rootType.rawDataLen) 
				throw new Exception ("length does not match!");
			return new NLXFieldValue (_rootType, _indexes, rawData);
		}

		/// <summary>
		/// Min and Max come from the field's own range, formatted as text and encoded into a full
		/// root buffer through createInstance(string).
		/// </summary>
		public IJCIValue Max
		{
			get 
			{ 
				if (category == TypeCategory.NUMERIC)
					return createInstance (_rootType._nlxSynchroValue.getMaxForField (_indexes).ToString());
				else
					return null;
			}
		}

		public IJCIValue Min
		{
			get
			{
				if (category == TypeCategory.NUMERIC)
					return createInstance (_rootType._nlxSynchroValue.getMinForField (_indexes).ToString());
				else
					return null;
			}
		}

		public IEnumStateCollection	EnumsStates //field
		{
			get 
			{ 
				if (category != TypeCategory.ENUM)
					return null;
				return new NLXEnumStateCollection (_rootType, _indexes);
			}
		}

		/// <summary>
		/// Starts from an all-zero root buffer and sets only this field. All other fields in the
		/// result hold the values decoded from zeros.
		/// </summary>
		public IJCIValue createInstance (string valueAsString)
		{
			byte[] rawData = new byte[_rootType.rawDataLen];
            rawData = _rootType._nlxSynchroValue.updateField(
                            rawData, _indexes, valueAsString);
			return new NLXFieldValue (_rootType, _indexes, rawData);
		}

		/// <summary>
		/// Always true for fields: no compatibility check is made.
		/// </summary>
		public bool CanCastTo(IJCIType targetType)
		{
			return true;
		}

		public TypeCategory category
		{
			get { return _rootType.getFieldCategory (_indexes); }
		}

		public string Name
		{
			get
			{
				return _rootType.getFieldName (_indexes);
			}
		}

		public int fieldsCount
		{
			get 
			{ 
				return _rootType.getFieldsCount (_indexes);
			}
		}
        
        /// <summary>
        /// Fields report the type index of their root NLXType.
        /// </summary>
        public int typeIndex
        {
            get 
            { 
                return _rootType.getFieldsTypeIndex (_indexes);
            }
        }

        /// <summary>
        /// Copies the current path and appends the new index, so {1} with index 3 gives {1,3} and
        /// the original path is not changed.
        /// </summary>
        public IJCIType getField (int index)
        {
            int [] newIndexes = new int [_indexes.Length + 1];
            Array.Copy (_indexes, newIndexes, _indexes.Length);
            newIndexes [_indexes.Length] = index;

            return new NLXFieldType (_rootType, newIndexes);
        }
	}
	#endregion

	#region [NLXValue]
	/// <summary>
	/// Summary description for NLXValue.
	/// </summary>
	internal class NLXValue : IJCIValue
	{
		/// <summary>
		/// Decoding and formatting are delegated to this root type.
		/// </summary>
		private NLXType _type;
		/// <summary>
		/// Replaced by a new array in setFieldValue. Other accessors read it in place.
		/// </summary>
		private byte[] _rawData;
        /// <summary>
        /// Only stored and returned by Units. Nothing else in this class reads it.
        /// </summary>
        private int _units;

		public NLXValue (NLXType type, byte[] rawData)
		{
			_type = type;
			_rawData = rawData;
		}

		public int fieldsCount
		{
			get 
			{ 
				return _type.fieldsCount;
			}
		}

        /// <summary>
        /// The field value receives this value's own buffer together with the single-index path.
        /// </summary>
        public IJCIValue getField (int index)
        {
            return new NLXFieldValue (_type, new int[] {index}, _rawData);
        }

		/// <summary>
		/// Produces the converter's rich text for the root, or a hex dump when the type has no
		/// info.
		/// </summary>
		public override string ToString()
		{
			//Value: rich string
			//Enum: string
			return _type._nlxSynchroValue.getValueAsString (_rawData, null, true);
		}

		public double ToNumeric()
		{
			// Only NUMERIC roots are converted. Enum, struct, textual and unknown values throw.
			if (_type.category != TypeCategory.NUMERIC)
				throw new Exception ("ToNumeric method not supported.\nOnly numeric type can be converted to double.");

			// Decodes this instance's own _rawData into a separate value and reads its first item.
			NLX.Converter.StructuredValue field = _type._nlxSynchroValue.getStructuredValue(_rawData, null);

            double d = NLXSynchroValue.FieldToDouble (field);

			return d;
		}

		/// <summary>
		/// Produces the whole buffer as hex in a "Hex Dump(...)" wrapper. The assert only fires in
		/// debug builds.
		/// </summary>
		private string StructToString()
		{
            System.Diagnostics.Debug.Assert(
                _type.category == TypeCategory.STRUCT,
                "This method has to be called only for struct field");

			string theResult = "Hex Dump(" + 
				AsciiByteConverter.bytes2HexAscii (_rawData) + ")";
			return theResult;
		}

		/// <summary>
		/// Returns label/value rows in a two-column array, whose row count and contents depend on
		/// the root category. In both struct layouts, row 0 is left null.
		/// </summary>
		public string[,] Details 
		{ 
			get 
			{
                string [,] theDetails;
                NLX.Converter.StructuredValue field;
                switch (_type.category)
                {
                    case (TypeCategory.STRUCT):
                        // A struct made only of ASCII character fields is shown as a quoted
                        // string. The bytes are always interpreted as SNVT_str_asc, whatever the
                        // actual type index is.
                        if (_type.isStructWithCharFieldsOnly())
                        {
                            theDetails = new string[7,2];
                            theDetails[1,0] = NLXType.STR_TYPE_INDEX;
                            theDetails[1,1] = _type._nlxSynchroValue.typeIndex.ToString(); 
                            theDetails[2,0] = NLXType.STR_DIRECTION; 
                            theDetails[2,1] = null; 
                            theDetails[3,0] = NLXType.STR_TEXTUAL;
                            theDetails[3,1] = NLXSynchroValue.MakeString(rawData, 
                                NLXSynchroValue.SNVT_str_asc);
                            theDetails[4,0] = NLXType.STR_TEXTUAL_ACTUAL_LENGTH;
                            theDetails[4,1] = 
                                (theDetails[3,1].Length - 2).ToString(); //-2 for double quote
                            theDetails[5,0] = NLXType.STR_RAW_VALUE_LEN; 
                            theDetails[5,1] = _rawData.Length.ToString(); 
                            theDetails[6,0] = NLXType.STR_RAW_VALUE; 
                            theDetails[6,1] = AsciiByteConverter.bytes2HexAscii (rawData); 
                        }
                        else
                        {
                            // Other structs are shown only as a hex dump and byte length.
                            theDetails = new string[5, 2];
                            theDetails[1,0] = NLXType.STR_TYPE_INDEX;
                            theDetails[1,1] = _type._nlxSynchroValue.typeIndex.ToString(); 
                            theDetails[2,0] = NLXType.STR_DIRECTION; 
                            theDetails[2,1] = null; 
                            theDetails[3,0] = NLXType.STR_RAW_VALUE; 
                            theDetails[3,1] = StructToString (); 
                            theDetails[4,0] = NLXType.STR_RAW_VALUE_LEN; 
                            theDetails[4,1] = _rawData.Length.ToString(); 
                        }
                        break;
                    // Without type info, the value row reuses ToString, which yields a hex dump in
                    // reduced mode.
                    case (TypeCategory.UNKNOWN):
				        theDetails = new string[6,2];
				        theDetails[0,0] = NLXType.STR_NAME; 
				        theDetails[0,1] = null; 
				        theDetails[1,0] = NLXType.STR_TYPE_INDEX; 
				        theDetails[1,1] = null; 
				        theDetails[2,0] = NLXType.STR_DIRECTION; 
				        theDetails[2,1] = null; 
				        theDetails[3,0] = NLXType.STR_RAW_VALUE; 
				        theDetails[3,1] = this.ToString(); 
				        theDetails[4,0] = NLXType.STR_RAW_VALUE_LEN; 
				        theDetails[4,1] = _rawData.Length.ToString(); 
				        theDetails[5,0] = NLXType.STR_NOTYPEINFO; 
				        theDetails[5,1] = NLXType.STR_NOTYPEINFO_DETAILS; 
                        break;
                    // Textual values show the standard name, the decoded string, its length
                    // without quotes, and the raw bytes.
                    case (TypeCategory.TEXTUAL):
                        theDetails = new string[7, 2];
                        theDetails[0,0] = NLXType.STR_NAME; 
                        theDetails[0,1] = NLXSynchroValue.MakeStringSNVTName (_type._nlxSynchroValue.typeIndex); 
                        theDetails[1,0] = NLXType.STR_TYPE_INDEX; 
                        theDetails[1,1] = _type._nlxSynchroValue.typeIndex.ToString(); 
                        theDetails[2,0] = NLXType.STR_DIRECTION; 
                        theDetails[2,1] = null; 
                        theDetails[3,0] = NLXType.STR_TEXTUAL;
                        theDetails[3,1] = NLXSynchroValue.MakeString(rawData, _type._nlxSynchroValue.typeIndex);
                        theDetails[4,0] = NLXType.STR_TEXTUAL_ACTUAL_LENGTH;
                        theDetails[4,1] = 
                            (theDetails[3,1].Length - 2).ToString(); //-2 for double quote
                        theDetails[5,0] = NLXType.STR_RAW_VALUE_LEN; 
                        theDetails[5,1] = _rawData.Length.ToString(); 
                        theDetails[6,0] = NLXType.STR_RAW_VALUE; 
                        theDetails[6,1] = AsciiByteConverter.bytes2HexAscii (rawData); 
                        break;

                    // Numeric rows combine this buffer's plain value with the root item's
                    // metadata. The labels of rows 0 and 1 are filled last.
                    case (TypeCategory.NUMERIC):
                        theDetails = new string[8,2];
                        // This item is taken from the shared tree before getValueAsString
                        // re-decodes it. Name, Min, Max, Unit and TypeName therefore come from the
                        // last decoded payload, while row 3 comes from this buffer.
                        field = _type._nlxSynchroValue._nlxValue[0];
                        theDetails[0,1] = field.Name;
				        theDetails[1,1] = _type._nlxSynchroValue.typeIndex.ToString(); 
                        theDetails[2,0] = NLXType.STR_DIRECTION; 
                        theDetails[2,1] = null; 
				        theDetails[3,0] = NLXType.STR_VALUE; 
                        theDetails[3,1] = _type._nlxSynchroValue.getValueAsString (
                            _rawData, null, false);
                        theDetails[4,0] = NLXType.STR_MIN; 
                        theDetails[4,1] = field.Min.ToString(); 
                        theDetails[5,0] = NLXType.STR_MAX; 
                        theDetails[5,1] = field.Max.ToString(); 
                        theDetails[6,0] = NLXType.STR_UNIT; 
                        theDetails[6,1] = field.UnitOfMeasure.ToString(); 
                        theDetails[7,0] = NLXType.STR_TYPENAME; 
                        theDetails[7,1] = field.TypeName.ToString(); 

                        //totally same values:
                        theDetails[0,0] = NLXType.STR_SNVT_TYPE; 
                        theDetails[1,0] = NLXType.STR_TYPE_INDEX; 
                        break;
                    // Enum rows show the rich text of the current state from this buffer. The type
                    // row uses the field's UnitFormat.
                    case (TypeCategory.ENUM):
                        theDetails = new string[5,2];
                        field = _type._nlxSynchroValue._nlxValue[0];
                        theDetails[0,0] = NLXType.STR_SNVT_TYPE; 
					    theDetails[0,1] = field.UnitFormat; 
				        theDetails[1,0] = NLXType.STR_TYPE_INDEX; 
				        theDetails[1,1] = _type._nlxSynchroValue.typeIndex.ToString(); 
                        theDetails[2,0] = NLXType.STR_DIRECTION; 
                        theDetails[2,1] = null; 
				        theDetails[3,0] = NLXType.STR_VALUE; 
                        theDetails[3,1] = _type._nlxSynchroValue.getValueAsString (
                            _rawData, null, true);
                        theDetails[4,0] = NLXType.STR_TYPENAME; 
                        theDetails[4,1] = field.TypeName.ToString(); 
                        
                        break;
                    default:
                        theDetails = new string[8,2];
                        field = _type._nlxSynchroValue._nlxValue[0];
                        theDetails[0,1] = field.Name;
                        theDetails[1,1] = ""; 
                        theDetails[2,0] = NLXType.STR_DIRECTION; 
                        theDetails[2,1] = null; 
				        theDetails[3,0] = NLXType.STR_VALUE; 
                        theDetails[3,1] = _type._nlxSynchroValue.getValueAsString (
                            _rawData, null, false);
                        theDetails[4,0] = NLXType.STR_MIN; 
                        theDetails[4,1] = field.Min.ToString(); 
                        theDetails[5,0] = NLXType.STR_MAX; 
                        theDetails[5,1] = field.Max.ToString(); 
                        theDetails[6,0] = NLXType.STR_UNIT; 
                        theDetails[6,1] = field.UnitOfMeasure.ToString(); 
                        theDetails[7,0] = NLXType.STR_TYPENAME; 
                        theDetails[7,1] = field.TypeName.ToString(); 

                        //totally same values:
                        theDetails[0,0] = NLXType.STR_SNVT_TYPE; 
                        theDetails[1,0] = NLXType.STR_TYPE_INDEX; 
                        break;
                }

			    return theDetails;
			}
		}

		public byte[] rawData
		{
			get 
			{ 
				return _rawData; 
			}
		}

        public IJCIType VarType
		{
			get 
			{ 
				return _type; 
			}
		}
        
        public int Units 
		{
			get 
			{ 
                return _units;
			}
			set 
			{ 
                _units = value;
			}
		}

		/// <summary>
		/// Decodes the other value's full buffer at the same path, using this type's decoder, into
		/// a plain string. That string is then written into this buffer at the same path, so both
		/// buffers must share this root layout.
		/// </summary>
		public void setFieldValue (int[] indexes, IJCIValue val)
		{
			//NLX allows assignment indipendently from type
            if (val is NLXFieldValue)
			{
				string valueAsString = _type._nlxSynchroValue.getValueAsString (
                    ((NLXFieldValue)val).getFullValueRawData(), indexes, false);
                // The result replaces _rawData with a new buffer. Other objects that were handed
                // the old array keep the old bytes.
                _rawData = _type._nlxSynchroValue.updateField (_rawData, indexes, valueAsString);
			}
			else
			{
				throw new System.Exception ("Assignment from not NLXFieldType Not supported!!");
			}
		}
	}
	#endregion
}
