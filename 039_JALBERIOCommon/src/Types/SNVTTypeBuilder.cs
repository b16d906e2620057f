/*
 * Turns entries of an XML type schema into type objects (numeric, enumeration, structure, text)
 * and caches them by ID in a shared pool. One instance is created lazily through GetInstance,
 * which loads the schema document. Build reads an entry with pGetTypeFromSNVT, maps its Type and
 * Length text to a native type with GetNativeType, fills missing limits with pGenericType, then
 * constructs and caches the matching type. Struct entries recurse: pBuildFields calls Build for
 * each field element, so nested types land in the same pool. Other builders make enumeration types
 * for hardware and behavior attributes, fixed N2 types, text types and signals, and static helpers
 * classify built types.
 */
using System;
using System.IO;
using System.Xml;
using System.Collections;

using JALBERIO.Common.Exceptions;
using JALBERIO.Common.Items;
using JALBERIO.Common.Utilities;
using JALBERIO.Common.Types.Signals;

namespace JALBERIO.Common.Types
{
	/// <summary>
	/// Constructors are private and GetInstance hands out one shared instance, so the loaded
	/// document and the type pool are shared by every caller.
	/// </summary>
	[Serializable]
	public class SNVTTypeBuilder
	{
		// Private class for building types from SNVT_Schema.xml
		private class MyType
		{
			/// <summary>
			/// Scratch record filled by pGetTypeFromSNVT from one schema entry; the Value fields
			/// stay null unless the entry has the matching element, and pGenericType then supplies
			/// defaults for limits and invalid values.
			/// </summary>
			public byte factor = 0;
			public byte N2Region = 0;
			public string name = "";
			public string nativeType = "";
			/// <summary>
			/// Set only when the native type text is Enum, from the entry's Enums element.
			/// </summary>
			public States states=null;
			/// <summary>
			/// Set only for Struct entries, one built type per field element in schema order.
			/// </summary>
			public Types fields=null;
			/// <summary>
			/// For structs pBuildFields adds each field's size here; for enums pGetTypeFromSNVT
			/// forces it to 1.
			/// </summary>
			public short size=0;
			public string measurement = "";
			public string units = "";
			public string bacnetUnit = "";
			public double ACoef = 0;
			public double BCoef = 0;
			public double CCoef = 0;
			public Value oInvalidVal = null;
			public Value oDefaultVal = null;
			public Value oMinVal = null;
			public Value oMaxVal = null;
		}
		public const string SNVT_PREFIX				= "SNVT";

		/// <summary>
		/// Names read from each schema entry: Factor and N2Region are attributes of the entry
		/// element, all the others are its child elements.
		/// </summary>
		public const string XML_ELEM_SNVT_NAME			= "Name";
		public const string XML_ELEM_SNVT_NATIVE_TYPE	= "Type";
		public const string XML_ELEM_SNVT_SIZE			= "Length";
		public const string XML_ELEM_SNVT_UNITS			= "Unit";
		public const string XML_ELEM_SNVT_INVALID_VALUE	= "InvalidValue";
		public const string XML_ELEM_SNVT_MIN_VAL	= "Min";
		public const string XML_ELEM_SNVT_MAX_VAL	= "Max";
		public const string XML_ELEM_SNVT_A_COEF	= "A_Coef";
		public const string XML_ELEM_SNVT_B_COEF	= "B_Coef";
		public const string XML_ELEM_SNVT_C_COEF	= "C_Coef";
		public const string XML_ATT_SNVT_FACTOR =	"Factor";
		public const string XML_ATT_SNVT_N2_REGION =	"N2Region";
		public const string XML_ELEM_SNVT_BACNET_UNIT = "BACnetUnit";
		public const string XML_ELEM_SNVT_FIELDS = "Fields";
		public const string XML_ELEM_SNVT_ENUMS = "Enums";
		public const string XML_ELEM_SNVT_MEASUREMENT = "Measure";
		public const string XML_ELEM_SNVT_DEFAULT_VALUE = "DefaultValue";

		// Consts defining the different types used by SNVT_Schema.xml
		public const string TYPE_ENUM			= "Enum";
		public const string TYPE_STRUCT			= "Struct";
		public const string TYPE_UNSIGNED_NUMERIC	= "UnsignedNumeric";
		public const string TYPE_SIGNED_NUMERIC		= "SignedNumeric";
		public const string TYPE_FLOAT			= "Float";
		public const string TYPE_BITFIELD		= "Bitfield";
		public const string TYPE_TEXTUAL		= "Textual";
		public const string TYPE_USER			= "User";
		/// <summary>
		/// Native type text given to the types from BuildN2Type; GetNativeType maps it by size, but
		/// pGenericType has no case for those results, so Build throws for schema entries of this
		/// kind.
		/// </summary>
		public const string TYPE_N2			= "N2Type";

		private static SNVTTypeBuilder	_theInstance = null;

		/// <summary>
		/// Cache of built types keyed by string: Build uses the requested ID including any
		/// "&amp;field" suffix, BuildN2Type uses "N2_" plus the region name. Entries live until
		/// ClearPool.
		/// </summary>
		private Hashtable _pool;
		// A manager to create Signals
		private SignalsManager _signalsManager;
		//returns an instance of this class
		public static SNVTTypeBuilder GetInstance(Stream snvtStream)
		{
			// Once an instance exists the stream is not read; the first loaded schema serves every
			// later call, whichever overload is used.
			if (_theInstance == null) 
			{
				_theInstance = new SNVTTypeBuilder(snvtStream);
			}

			return _theInstance;
		}
		//returns an instance of this class
		public static SNVTTypeBuilder GetInstance(string SNVTFile)
		{
			// Same lazy rule as the stream overload: the file name only matters on the first call.
			if( _theInstance == null )
			{
				_theInstance = new SNVTTypeBuilder( SNVTFile );
			}

			return _theInstance;
		}

		private SNVTTypeBuilder(string filename)
			: this()
		{
			oDoc.Load(filename);
		}
		
		private SNVTTypeBuilder(Stream filestream)
			: this()
		{
			oDoc.Load(filestream);

			// Rewinds the stream after loading so the caller can read the same data again from the
			// start.
			filestream.Seek(0,SeekOrigin.Begin);
		}

		private XmlDocument oDoc = null;

		private SNVTTypeBuilder()
		{
			if(_pool == null)
				_pool = new Hashtable(100,(float)0.8);
			oDoc = new XmlDocument();
			// With no resolver, external DTDs or entities referenced by the schema are not fetched
			// while loading.
			oDoc.XmlResolver = null;
			// Get the instance 
			_signalsManager = SignalsManager.GetInstance();
		}

		/// <summary>
		/// Not pooled: each call returns a new enumeration type with the fixed ID SNVT_0 over the
		/// given states and no invalid or default value.
		/// </summary>
		public IEnumType BuildEnumType(IStates states)
		{
			return new EnumType("SNVT_0",
				"EnumOverride",
				(IEnumValue)null,
				(IEnumValue)null,
				states);
		}

		public IType BuildSignal(string sID)
		{

			IType signal = null;


			// Signals come from SignalsManager and bypass the type pool.
			signal = _signalsManager.GetSignal(sID);

			return signal;
		}

		public IType BuildSignal(States states)
		{
			return  _signalsManager.GetSignal(states);

		}

		public IType BuildN2Type(N2Types region)
		{
			Type t = null;
			// Cache key is "N2_" plus the enum member's name, e.g. "N2_Region_6", so each region
			// is built once until ClearPool.
			string ID="N2_"+region;

			if(_pool.Contains(ID))
			{
				t = (Type)_pool[ID];
			}
			else
			{
				string name = EnumStringConverter.EnumToString(region)+" Type";

				// Regions 1, 3 and 5 use the N2 float size with SN4 and float limits, region 6 the
				// 16-bit size with UN2 limits, regions 2, 4 and 7 the 8-bit size with UN1 limits;
				// all have factor 0 and a default of zero.
				switch (region)
				{
					case N2Types.Region_1:
					case N2Types.Region_3:
					case N2Types.Region_5:
						t = new NumericType(ID,
						TYPE_N2,
						name,
						0,
						(byte)region,
						(short)Constants.N2IO_FLOAT,
						"",
						(NumericValue)Constants.MIN_FLOAT,
						(NumericValue)Constants.MAX_FLOAT,1,0,0, null,
						(NumericValue)0, // default value is zero
						eNativeType.SN4
						);
						break;

					case N2Types.Region_6:
						t = new NumericType(ID,
						TYPE_N2,
						name,
						0,
						(byte)region,
						(short)Constants.N2IO_UInt16,
						"",
						(NumericValue)Constants.MIN_UN2,
						(NumericValue)Constants.MAX_UN2,1,0,0, null,
						(NumericValue)0, // default value is zero
						eNativeType.UN2
						);
						break;

					case N2Types.Region_2:
					case N2Types.Region_4:
					case N2Types.Region_7:
						t = new NumericType(ID,
						TYPE_N2,
						name,
						0,
						(byte)region,
						(short)Constants.N2IO_UInt8,
						"",
						(NumericValue)Constants.MIN_UN1,
						(NumericValue)Constants.MAX_UN1,1,0,0, null,
						(NumericValue)0, // default value is zero
						eNativeType.UN1
						);

						break;

					case N2Types.ArrayType:
						// The array's element type is the region 7 type, built or fetched from the
						// pool by a recursive call before the array is made.
						t = new ArrayType(ID,TYPE_N2,name,0,0,null,null, BuildN2Type( N2Types.Region_7));

						break;
				}

				// A region not listed above leaves t null, so nothing is cached and null is
				// returned.
				if (t!=null)
				{
					t.fixTypes();
					_pool.Add(ID, t);
				}
			}

			return t;
		}

		public IType Build(string ID)
		{
			string originalID = "";
			Type t = null;
			MyType myType;
			eGenericType genType;
			eNativeType	nType;

			//Validate that the SNVT is what builders think it's suppose to be (e.g. SNVT_xxx_yyy format)
			if ( ID.StartsWith("SNVT_") == false )
			ID = "SNVT_" + ID;

			// originalID keeps the "&field" suffix and is the pool key, while ID loses it and
			// names the schema entry. Example: Build("x_y&f") reads entry SNVT_x_y but caches
			// under SNVT_x_y&f, so each struct field gets its own Type object whose field name can
			// be set without touching other uses.
			originalID = ID;
			//If it has an "&" split it into the typeID and the name
			if (ID.IndexOf("&") >= 0 )
			{
				ID = originalID.Substring(0,ID.IndexOf("&"));
			}

			// check to see if we have already built this type. If so, use the one we already built.
			if(_pool.Contains(originalID))
			{
				t = (Type)_pool[originalID];
			}
			else
			{
				// Reading a struct entry already builds and pools all its fields through
				// pBuildFields, before this type itself is constructed.
				myType = pGetTypeFromSNVT(ID);

				// Size matters for numeric kinds: e.g. SignedNumeric with Length 2 gives SN2,
				// while Float with any Length but 2 gives Float.
				nType = SNVTTypeBuilder.GetNativeType(myType.nativeType,myType.size);

				// pGenericType also fills missing min, max and invalid values in myType, so it
				// must run before the constructors below read them.
				genType = pGenericType(nType, myType);

				switch (genType)
				{
					case eGenericType.Textual:
						t = new TextType(ID,
							myType.nativeType,
							myType.name,
							myType.factor, 
							myType.N2Region,
							(int) myType.size,
							(TextValue)myType.oInvalidVal, 
							(TextValue)myType.oDefaultVal);
						
						t.fixTypes();
						break;
					case eGenericType.Numeric:
						t = new NumericType(ID,
							myType.nativeType,
							myType.name,
							myType.factor,
							myType.N2Region,
							(int)myType.size,
							myType.units,
							(NumericValue)myType.oMinVal,
							(NumericValue)myType.oMaxVal,
							myType.ACoef,
							myType.BCoef,
							myType.CCoef,
							(NumericValue)myType.oInvalidVal,
							(NumericValue)myType.oDefaultVal,
							nType);
						t.fixTypes();
						break;
					// Enumerations are built with size 1 whatever the schema's Length says.
					case eGenericType.Enumeration:
						t = new EnumType(ID,
							myType.nativeType,
							myType.name,
							myType.factor,
							myType.N2Region,
							1,
							(EnumValue)myType.oInvalidVal,
							(EnumValue)myType.oDefaultVal,
							(States)myType.states);
						t.fixTypes();
						break;
					case eGenericType.Struct:
						t = new StructType(ID,
							myType.nativeType,
							myType.name,
							myType.factor,
							myType.N2Region,
							myType.size,
							(StructValue)myType.oInvalidVal,
							(StructValue)myType.oDefaultVal,
                            (Types)myType.fields);
						t.fixTypes();
						break;
					// Reached for Invalid, User and N2 native types; the exception leaves the pool
					// unchanged.
					case eGenericType.Unknown:
					default:
						t = null;
						throw new JALBERIO.Common.Exceptions.TypesException("The Type ["+ID+"] "+myType.name+"\nhas a Native Type ("+myType.nativeType+") that is unknown!");
				}
	
				if (t != null) 
					_pool.Add(originalID,t);
			}

			return t;
		}

		/// <summary>
		/// Not pooled: each call builds a new enum type named "HwEnum_" + kind + "_" + node name,
		/// with size 1 and no invalid or default value; a kind pBuildEnums does not list yields an
		/// empty state set.
		/// </summary>
		public IType BuildHwAttribute(XmlNode node , eHwEnumType hwEnumType)
		{
			EnumType t = null;
			States states;
			string typeName;
		
			typeName = "HwEnum_"+hwEnumType+"_"+node.Name;

			states = pBuildEnums(node,hwEnumType);

			t = new EnumType(typeName,
				"HwEnum",
				node.Name,
				0,
				0,
				1,
				null,
				null,
				(States)states);

			t.fixTypes();
			return t;
		}

		/// <summary>
		/// Static and not pooled: the ID only records the length, e.g. length 12 gives "Text_12",
		/// and each call returns a new object.
		/// </summary>
		public static IType BuildText(int length)
		{	
			TextType t = null;
			string ID="Text_"+length;

			t = new TextType(ID, "Text","",0,7,length,null,null);
		
			if (t!=null)
			{
				t.fixTypes();
			}
			
			return t;
		}

		/// <summary>
		/// The type is named after the attribute node and its default is its first state; id, when
		/// given, names a schema entry without the SNVT_ prefix whose Factor attribute is copied.
		/// </summary>
		public IType BuildBehaviorAttribute(XmlNode attNode, string id)
		{
			EnumType t = null;
			States states;
			State	FirstState= null;
			byte Factor=0;
			

			//get states from attribute
			states = pBuildAttributeStates(attNode,ref FirstState);

			if(id != null)
			{
				Factor = GetFactor(id);
			}
		

			//Attribute type names are the parameter name, because PropertyPages displays
			//the typeName as the default name for states.
			t = new EnumType(attNode.Name, 
				"AttEnum",
				attNode.Name,
				Factor,
				0,
				1,
				null,
				null,
				(States)states);

			if (t!=null)
			{
				t.fixTypes();
			}

			//Use the first state in the state sequence as the default.
			t.SetDefault(t.CreateValue(FirstState));
			
			return t;
		}


		/// <summary>
		/// GetFactor, GetSize and IsStruct re-read the schema entry on every call instead of using
		/// the pool; for a struct entry this still builds its fields through Build and adds them to
		/// the pool.
		/// </summary>
		public byte GetFactor(string id)
		{
			MyType t = new MyType();

			t = pGetTypeFromSNVT("SNVT_"+id);
			return t.factor;
		}

		// Function to retrieve the size of a SNVT 
		public short GetSize(string id)
		{
			MyType t = new MyType();
			t = pGetTypeFromSNVT("SNVT_"+id);
			return t.size;
		}

		// Function to determine if the SNVT is a struct or not
		public bool IsStruct(string id)
		{
			MyType t = new MyType();
			t = pGetTypeFromSNVT("SNVT_" + id);
			// Compares against TYPE_STRUCT, the text the schema uses for structs.
			return (t.nativeType == TYPE_STRUCT);
		}

		/// <summary>
		/// Later Build and BuildN2Type calls construct fresh objects, so they no longer share
		/// identity with types handed out earlier.
		/// </summary>
		public void ClearPool()
		{
			_pool.Clear();
		}

		private States pBuildAttributeStates(XmlNode attNode, ref State FirstState)
		{
			States states = null;
			State state;

			XmlNode node;
			string name="", Differential;
			short val;

			byte Factor;
			byte stateorder = 0;

			// States are the children of a child element that carries the attribute node's own
			// name; without one, null is returned.
			node = attNode.SelectSingleNode(attNode.Name);
		
			if(node != null)
			{
				states = new States();
				foreach(XmlNode childNode in node.ChildNodes)
				{
					name = childNode.Name;
					string valString = childNode.FirstChild.Value;
					// GetAttribute yields an empty string when Differential is absent.
					Differential = (childNode as XmlElement).GetAttribute("Differential");
					// Each child's text is both the state value, which must fit a short, and, with
					// the SNVT_ prefix, the schema entry whose Factor the state gets: text "3"
					// gives value 3 and the Factor of entry SNVT_3.
					val = (short) short.Parse(valString);
					Factor = GetFactor(valString);
					// The first child also yields a separate FirstState object with the same data
					// and order 0, which the caller uses as the default.
					if(stateorder ==0)  FirstState = new AttributeState(name,val,Factor,stateorder,Differential);
				    state = new AttributeState(name,val,Factor,stateorder,Differential);
					states.Add(state);
					// stateorder is a byte, so order numbers count from 0 in document order and
					// stay within 0 to 255.
					stateorder++;
				}
			}

			return states;
		}

		/*
		 * Builds the enumerations for Hardware attributes.
		 */
		private States pBuildEnums(XmlNode node , eHwEnumType hwEnumType)
		{
			int index;	
			string valStr;
			States states = new States();

			// These kinds allow a "value:extra" form: the device's channel and setup tables (AIChannel,
			// AISetup, ...) among them. The text before the first colon is parsed, so "3:xyz" gives 3.
			if( 
				hwEnumType == eHwEnumType.AnalogIn
				|| hwEnumType == eHwEnumType.PackageType
				|| hwEnumType == eHwEnumType.eAIChannel || hwEnumType == eHwEnumType.eAISetup
				|| hwEnumType == eHwEnumType.eAIFanSetup || hwEnumType == eHwEnumType.eAOChannel
				|| hwEnumType == eHwEnumType.eAOSetup || hwEnumType == eHwEnumType.eDIChannel
				|| hwEnumType == eHwEnumType.eDOChannel || hwEnumType == eHwEnumType.eRefrigerant
				)
			{
				string stateName;
				short val;
				State state;

				// Only element children become states, so comments and whitespace nodes are
				// skipped.
				foreach(XmlNode childNode in node.ChildNodes)
				{
					if(childNode is XmlElement)
					{
						stateName = childNode.Name;

						valStr = childNode.FirstChild.Value;
						
						index = valStr.IndexOf(":");

						string valueString;

						// index > 0 means a colon after at least one character; text without a
						// colon is parsed whole.
						if(index > 0)
						{
							valueString = valStr.Substring(0,index);
						}
						else
						{
							valueString = valStr;
						}

						val = short.Parse(valueString);
	

						state = new State(stateName,val);
						
						states.Add(state);
					}
				}
			}
			else 
			{
				// These kinds and the next list take plain integer text; any kind named in neither
				// list leaves the returned set empty.
				if(hwEnumType == eHwEnumType.AnalogEnableHwLogic 
					|| hwEnumType == eHwEnumType.DigitalEnableHwLogic
					|| hwEnumType == eHwEnumType.EEPromSize
					)
				{
					pFillUpStates(states,node);
				}
				else if ( 
					hwEnumType == eHwEnumType.AnalogOutHardware			// These attributes are parsed exactly like
					|| hwEnumType == eHwEnumType.DigitalIn		// the ones above.
					|| hwEnumType == eHwEnumType.DigitalIO
					|| hwEnumType == eHwEnumType.DigitalOut	
					|| hwEnumType == eHwEnumType.DigitalOutHardware
					|| hwEnumType == eHwEnumType.Relay
					)
				{
					pFillUpStates(states,node);
				}
			}

			return states;
		}

		/*
		 * Function used to read XMLNodes and create states in the states.
		 */
		private void pFillUpStates(States states, XmlNode node)
		{
			State state;
			short val;
			string stateName;

			// Each element child's text must parse as a short; states keep document order.
			foreach(XmlNode childNode in node.ChildNodes)
			{
				if(childNode is XmlElement)
				{
					stateName = childNode.Name;

					val = short.Parse(childNode.FirstChild.Value);
					
					state = new State(stateName,val);
					
					states.Add(state);
				}
			}
		}

		/// <summary>
		/// Maps a native type to the constructor family Build uses and, as a side effect, fills
		/// limits the schema left out with the Constants values for that native type.
		/// </summary>
		private eGenericType pGenericType(eNativeType en, MyType myType)
		{
			switch (en)
			{
				case eNativeType.SN1:
					if (myType.oMaxVal==null) myType.oMaxVal = new NumericValue(Constants.MAX_SN1);
					if (myType.oMinVal==null) myType.oMinVal = new NumericValue(Constants.MIN_SN1);
					return eGenericType.Numeric;
				case eNativeType.SN2:
					if (myType.oMaxVal==null) myType.oMaxVal = new NumericValue(Constants.MAX_SN2);
					if (myType.oMinVal==null) myType.oMinVal = new NumericValue(Constants.MIN_SN2);
					return eGenericType.Numeric;
				case eNativeType.SN4:
					if (myType.oMaxVal==null) myType.oMaxVal = new NumericValue(Constants.MAX_SN4);
					if (myType.oMinVal==null) myType.oMinVal = new NumericValue(Constants.MIN_SN4);
					return eGenericType.Numeric;
				case eNativeType.UN1:
					if (myType.oMaxVal==null) myType.oMaxVal = new NumericValue(Constants.MAX_UN1);
					if (myType.oMinVal==null) myType.oMinVal = new NumericValue(Constants.MIN_UN1);
					return eGenericType.Numeric;
				case eNativeType.UN2:
					if (myType.oMaxVal==null) myType.oMaxVal = new NumericValue(Constants.MAX_UN2);
					if (myType.oMinVal==null) myType.oMinVal = new NumericValue(Constants.MIN_UN2);
					return eGenericType.Numeric;
				case eNativeType.UN4:
					if (myType.oMaxVal==null) myType.oMaxVal = new NumericValue(Constants.MAX_UN4);
					if (myType.oMinVal==null) myType.oMinVal = new NumericValue(Constants.MIN_UN4);
					return eGenericType.Numeric;
				case eNativeType.ShortFloat:
					if (myType.oMaxVal==null) myType.oMaxVal = new NumericValue(Constants.MAX_SHORT_FLOAT);
					if (myType.oMinVal==null) myType.oMinVal = new NumericValue(Constants.MIN_SHORT_FLOAT);
					// Float kinds also get a default invalid value when the schema gives none;
					// other numeric kinds keep theirs null.
					if (myType.oInvalidVal==null) myType.oInvalidVal = new NumericValue(32752);
					return eGenericType.Numeric;
				case eNativeType.Float:
					if (myType.oMaxVal==null) myType.oMaxVal = new NumericValue(Constants.MAX_FLOAT);
					if (myType.oMinVal==null) myType.oMinVal = new NumericValue(Constants.MIN_FLOAT);
					if (myType.oInvalidVal==null) myType.oInvalidVal = new NumericValue(2139160576);
					return eGenericType.Numeric;
				case eNativeType.BF1:
					if (myType.oMaxVal==null) myType.oMaxVal = new NumericValue(Constants.MAX_BF1);
					if (myType.oMinVal==null) myType.oMinVal = new NumericValue(Constants.MIN_BF1);
					return eGenericType.Numeric;
				case eNativeType.BF2:
					if (myType.oMaxVal==null) myType.oMaxVal = new NumericValue(Constants.MAX_BF2);
					if (myType.oMinVal==null) myType.oMinVal = new NumericValue(Constants.MIN_BF2);
					return eGenericType.Numeric;
				case eNativeType.BF4:
					if (myType.oMaxVal==null) myType.oMaxVal = new NumericValue(Constants.MAX_BF4);
					if (myType.oMinVal==null) myType.oMinVal = new NumericValue(Constants.MIN_BF4);
					return eGenericType.Numeric;
				case eNativeType.Enumeration:
					// InvalidValue and DefaultValue elements are read as numbers; an enum keeps
					// them as the state of that value.
					if (myType.oInvalidVal is NumericValue)
					{
						// An invalid value whose number GetStateName does not name keeps that
						// number under the name "Invalid"; e.g. InvalidValue 255 with no state
						// named for 255 becomes state Invalid=255.
						int invalid = (int)((NumericValue)myType.oInvalidVal).InternalValue;
						myType.oInvalidVal = new EnumValue(new State(myType.states.GetStateName(invalid) ?? "Invalid", invalid));
					}
					if (myType.oDefaultVal is NumericValue)
						myType.oDefaultVal = new EnumValue(myType.states.GetStateByValue((int)((NumericValue)myType.oDefaultVal).InternalValue));
					// With no InvalidValue element, a state named Invalid is used if GetStateValue
					// gives a positive value for it, else a state with value 255 if GetStateName
					// finds one; otherwise the invalid value stays null.
					if (myType.oInvalidVal==null) 
					{
						int iInvalid = myType.states.GetStateValue("Invalid");
						string sFirst = myType.states.GetStateName(255);
						if (iInvalid>0)
							myType.oInvalidVal = new EnumValue(new State("Invalid",iInvalid));
						else if (sFirst!=null)
							myType.oInvalidVal = new EnumValue(new State(sFirst,255));
					}
					return eGenericType.Enumeration;
				case eNativeType.Struct:
					return eGenericType.Struct;
				case eNativeType.Textual:
					return eGenericType.Textual;
				default:
					return eGenericType.Unknown;
			}

		}

		/// <summary>
		/// Returns Invalid for an unknown type text or for a numeric, bitfield or N2 size other
		/// than 1, 2 or 4; e.g. ("UnsignedNumeric", 3) gives Invalid, which Build later rejects.
		/// </summary>
		public static eNativeType GetNativeType(string nativeType, short size)
		{
			eNativeType en = eNativeType.Invalid;

			switch(nativeType)
			{
					// Special treatment for type N2
				case TYPE_N2:
					switch (size)
					{
						case 1: 
							en = eNativeType.N2_UInt8; 
							break;
						case 2: 
							en = eNativeType.N2_UInt16; 
							break;
						case 4: 
							en = eNativeType.N2_Float; 
							break;
						default:
							break;
					}
					break;

				case TYPE_UNSIGNED_NUMERIC:
					switch (size)
					{
						case 1: 
							en = eNativeType.UN1; 
							break;
						case 2: 
							en = eNativeType.UN2; 
							break;
						case 4: 
							en = eNativeType.UN4; 
							break;
						default: 
							break;
					}
					break;
				case TYPE_SIGNED_NUMERIC:
					switch (size)
					{
						case 1: 
							en = eNativeType.SN1; 
							break;
						case 2: 
							en = eNativeType.SN2; 
							break;
						case 4: 
							en = eNativeType.SN4; 
							break;
						default: 
							break;
					}
					break;
				case TYPE_FLOAT:
					switch (size)
					{
						// Only Length 2 selects ShortFloat; any other length, including 0 when
						// Length is missing, gives Float.
						case 2: 
							en = eNativeType.ShortFloat; 
							break;
						default: 
							en = eNativeType.Float; 
							break;
					}
					break;
				case TYPE_BITFIELD:
					switch (size)
					{
						case 1: 
							en = eNativeType.BF1; 
							break;
						case 2: 
							en = eNativeType.BF2; 
							break;
						case 4: 
							en = eNativeType.BF4; 
							break;
						default: 
							break;
					}
					break;
				case TYPE_ENUM:
					en = eNativeType.Enumeration;
					break;
				case TYPE_STRUCT:
					en = eNativeType.Struct;
					break;
				case TYPE_TEXTUAL:
					en = eNativeType.Textual;
					break;
				case TYPE_USER:
					en = eNativeType.User;
					break;
				default:
					break;
			}
			return en;
		}

		private MyType pGetTypeFromSNVT(string ID)
		{
			MyType myType = new MyType();

			XmlElement root;
			XmlNode SNVT;
			double invalid=0, min=0, max=0,defaultValue=0;

			root=oDoc.DocumentElement;
			// The entry is found as a direct child of the root element whose name is the full ID,
			// e.g. SNVT_x_y.
			SNVT = root.SelectSingleNode(ID);

			foreach(XmlAttribute xmlAttribute in SNVT.Attributes) 
			{
				if(xmlAttribute.Name ==XML_ATT_SNVT_FACTOR)
				{
					myType.factor = byte.Parse(xmlAttribute.Value);
				}
				else if(xmlAttribute.Name==XML_ATT_SNVT_N2_REGION)
				{
					myType.N2Region = byte.Parse(xmlAttribute.Value);
				}

			}


			// Children are handled in document order, and a later element of the same name
			// overwrites an earlier one.
			foreach(XmlNode nd in SNVT.ChildNodes) 
			{
				if (nd.NodeType == XmlNodeType.Element) 
				{
					if (nd.Name == XML_ELEM_SNVT_NAME) 
					{
						myType.name = nd.FirstChild.Value;
					}
					else if (nd.Name == XML_ELEM_SNVT_NATIVE_TYPE)
					{
						myType.nativeType = nd.FirstChild.Value;
						if (myType.nativeType == TYPE_ENUM) 
						{
							// Enums are collected from the whole entry, so the Enums element may
							// sit before or after Type.
							myType.states = pBuildEnums(SNVT);
						}
						else if (myType.nativeType == TYPE_STRUCT) 
						{
							// pBuildFields adds each field's size to myType.size, so the result
							// depends on where Length sits: a Length element before Type is added
							// to, one after Type replaces the sum.
							myType.fields = pBuildFields(oDoc, SNVT,myType);
						}
					}
					else if (nd.Name == XML_ELEM_SNVT_SIZE) 
					{
						myType.size = short.Parse(nd.FirstChild.Value);
					}
					else if (nd.Name == XML_ELEM_SNVT_MEASUREMENT)
					{
						myType.measurement = nd.FirstChild.Value;
					}
					else if (nd.Name == XML_ELEM_SNVT_UNITS) 
					{
						if(nd.FirstChild != null)
						{
							myType.units = nd.FirstChild.Value;
						}
					}
					else if (nd.Name == XML_ELEM_SNVT_BACNET_UNIT) 
					{
						myType.bacnetUnit = nd.FirstChild.Value;
					}
					else if (nd.Name == XML_ELEM_SNVT_A_COEF) 
					{
						// The text passes through FixDecimal before double.Parse, which reads it
						// with the current culture's number format.
						myType.ACoef = double.Parse(JALBERIO.Utilities.Converters.BaseConverter.FixDecimal(nd.FirstChild.Value));
					}
					else if (nd.Name == XML_ELEM_SNVT_B_COEF) 
					{
						myType.BCoef = double.Parse(JALBERIO.Utilities.Converters.BaseConverter.FixDecimal(nd.FirstChild.Value));
					}
					else if (nd.Name == XML_ELEM_SNVT_C_COEF) 
					{
						myType.CCoef = double.Parse(JALBERIO.Utilities.Converters.BaseConverter.FixDecimal(nd.FirstChild.Value));
					}
					else if (nd.Name == XML_ELEM_SNVT_INVALID_VALUE) 
					{
						// An empty InvalidValue, Min, Max or DefaultValue element has no child and
						// leaves the value null, so pGenericType may supply one; all four are
						// stored as NumericValue, and enums convert them later.
						if (nd.FirstChild!=null)
						{
							string val = nd.FirstChild.Value;
							invalid = double.Parse(JALBERIO.Utilities.Converters.BaseConverter.FixDecimal(val));
							myType.oInvalidVal = new NumericValue(invalid);
						}
					}
					else if (nd.Name == XML_ELEM_SNVT_MIN_VAL) 
					{
						if (nd.FirstChild!=null)
						{
							string val = nd.FirstChild.Value;
							min = double.Parse(JALBERIO.Utilities.Converters.BaseConverter.FixDecimal(val));
							myType.oMinVal = new NumericValue(min);

						}
					}
					else if (nd.Name == XML_ELEM_SNVT_MAX_VAL) 
					{
						if (nd.FirstChild!=null)
						{
							string val = nd.FirstChild.Value;
							max = double.Parse(JALBERIO.Utilities.Converters.BaseConverter.FixDecimal(val));
							myType.oMaxVal = new NumericValue(max);
						}
					}
						//read in the Default Value
					else if (nd.Name == XML_ELEM_SNVT_DEFAULT_VALUE) 
					{
						if (nd.FirstChild!=null)
						{
							string val = nd.FirstChild.Value;
							defaultValue = double.Parse(JALBERIO.Utilities.Converters.BaseConverter.FixDecimal(val));
							myType.oDefaultVal = new NumericValue(defaultValue);
						}
					}
					
				}
			}
			// If coefficients not specified, set them such to return the same number (i.e. x = x).
			if (myType.ACoef==0 && myType.CCoef==0 && myType.BCoef==0)
			{
				myType.ACoef=1;
				myType.BCoef=0;
				myType.CCoef=0;
			}
			// Enumerations always get size 1 here, overriding any Length element.
			if (myType.nativeType==TYPE_ENUM) myType.size = 1;
			return myType;
		}

		private Types pBuildFields(XmlDocument doc, XmlNode snvtNode, MyType t)
		{
			// One scratch MyType is reused for every field; only name, size and nativeType are
			// set, and size is reset to 0 per field.
			MyType myType = new MyType();
			Types fields = null;
			Type ttt;
			string snvtID;
			eNativeType nType;
			XmlNode snvt;

			foreach(XmlNode node in snvtNode.ChildNodes) 
			{
				if (node.Name == XML_ELEM_SNVT_FIELDS) 
				{
					// Capacity counts every child node, comments included, but only element
					// children are added.
					fields = new Types(node.ChildNodes.Count);
					foreach(XmlNode childNode in node.ChildNodes) 
					{
						if (childNode.NodeType == XmlNodeType.Element) 
						{
							myType.name = childNode.Name;
							
							// A field element's text names the entry without its prefix, e.g.
							// field text x_y refers to entry SNVT_x_y.
							snvtID = "SNVT_"+childNode.FirstChild.Value;
							snvt = doc.DocumentElement.SelectSingleNode(snvtID);

							myType.size = 0;
							if(snvt.SelectSingleNode(XML_ELEM_SNVT_SIZE)!=null)
							{
								myType.size = short.Parse(snvt.SelectSingleNode(XML_ELEM_SNVT_SIZE).FirstChild.Value);
							}

							myType.nativeType = snvt.SelectSingleNode(XML_ELEM_SNVT_NATIVE_TYPE).FirstChild.Value;
							nType = GetNativeType(myType.nativeType,myType.size);
							// Enum fields count as size 1, matching what pGetTypeFromSNVT does for
							// the field's own entry.
							if (nType==eNativeType.Enumeration) myType.size = 1;
							try
							{
								//	An "&" and the field name are added to the key
								//	used by the TypeBuilder to give unique names to the type objects.
								ttt = (Type)Build(snvtID +"&"+ myType.name);
								//	Set the size of the field, if it is not already defined before.
								if (myType.size==0)
									myType.size = (short)ttt.Length;
								// Each field has its own pooled object because of the "&" key, so
								// naming it here does not rename the same type used under another
								// field name.
								ttt.setFieldName(myType.name);
								fields.Add(ttt);
								// Example: fields whose sizes are 2 and 1 add 3 to the struct's
								// size.
								t.size += myType.size;
							}
							catch (InvalidOperationException ioe)
							{
								// InvalidOperationException from building a field is rethrown as
								// TypesException with the same message; other exceptions pass
								// through unchanged.
								throw new JALBERIO.Common.Exceptions.TypesException(ioe.Message);
							}
						}
					}
				}
			}

			return fields;
		}

		private States pBuildEnums(XmlNode oSnvtNode)
		{
			States states = null;
			State state;
			string name;
			byte val;

			foreach(XmlNode node in oSnvtNode.ChildNodes) 
			{
				if (node.Name == XML_ELEM_SNVT_ENUMS) 
				{
					// Values go through Convert.ToByte, so each must be 0 to 255; without an Enums
					// element the method returns null.
					states = new States(node.ChildNodes.Count);
					foreach(XmlNode childNode in node.ChildNodes) 
					{
						name = childNode.Name;
						val = System.Convert.ToByte(childNode.FirstChild.Value);
						state = new State(name,val);
						states.Add(state);
					}
				}
			}

			return states;
		}

		// given a struct SNVT and the "name" of a field, this function will find the ID
		// used by the SNVT_schema.xml. The ID is used by the type builder to create the signal.
		// STRUCT_ID has SNVT_ in front, i.e. SNVT_disch_temp_cntrlr.
		// name is the name of a field, i.e. cmd_disch_pressure.
		public string GetIDFromName(string STRUCT_ID, string name)
		{
			XmlNode SNVT, fields;
			string ret=null;

			// Returns the field element's text, the schema ID without its SNVT_ prefix as
			// pBuildFields reads it, or null when the struct, its Fields element or a field of
			// that name is missing; the first match wins.
			SNVT = oDoc.DocumentElement.SelectSingleNode(STRUCT_ID);
			if (SNVT!=null)
			{
				fields = SNVT.SelectSingleNode(XML_ELEM_SNVT_FIELDS);
				if (fields != null)
				{
					foreach(XmlNode node in fields.ChildNodes)
					{
						if (node.Name == name)
						{
							ret = node.FirstChild.Value;
							break;
						}
					}
				}
			}
			return ret;
		}

		/*
		 * Returns the special category of a type.
		 * Temperature types (95) and manually made types such as (40050,40051) are recognized by their NumericID.
		 */
		public static eSpecialType GetSpecialType(IType t)
		{
			// Signal types are classified first; then the NumericID cases win over the class
			// checks below, e.g. a NumericType with NumericID 95 gives Temperature, not Numeric.
			if(t is JALBERIO.Common.Signals.SignalType)
				return eSpecialType.Signal;

			Type ut = t as Type;
			switch (ut.NumericID)
			{
					//Temperature
				case 40050:
				case 40051:
					//humidity
				case 40060:
				case 40061:
				case 40070:
					return eSpecialType.Signal_N2;
						//both offset and settings.
				case 95:
					return eSpecialType.Temperature;
				case 4003:
					return eSpecialType.Hw_Ai_Proto;
				default:
					//NumericType
					if (ut is NumericType)
					{
						// Bitfield native types count as Bits; any other NumericType is Numeric.
						switch (((NumericType)ut).NativeType)
						{
							case eNativeType.BF1:
							case eNativeType.BF2:
							case eNativeType.BF4:
								return eSpecialType.Bits;
							default:
								return eSpecialType.Numeric;
						}					
					}
					else if( ut is EnumType )
					{
						// EnumType
						return eSpecialType.Enumeration;
					}
					else if( ut is StructType )
					{
						// StructType
						return eSpecialType.Structure;
					}
					else if( ut is TextType )
					{
						// TextType;
						return eSpecialType.Text;
					}
					// Any other Type subclass gets None.
					return eSpecialType.None;
			}
		}
		public static eSchedulerType GetSchedulerType(int numericID)
		{
			eSchedulerType e =	eSchedulerType.NoScheduler;
			
			// Only numbers that are defined members of eSchedulerType are cast; a numericID with
			// no matching member gives NoScheduler.
			if(Enum.IsDefined(typeof(eSchedulerType),numericID))
				e=	(eSchedulerType) numericID;

			return e;
		}
	}
}
