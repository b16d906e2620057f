namespace JALBERIO.Network.LON.LoomWrapper
{
	using System;
	using System.Diagnostics;
	
	/// <summary>
	/// A view of one field inside a root value: the root type plus a path of field indexes, sharing
	/// the root's whole raw buffer.
	/// </summary>
	internal class NLXFieldValue : JALBERIO.Network.IJCIValue
	{
		NLXType _rootType;
		int[] _indexes;
		byte[] _rawData;
		int _units = 0;

		/// <summary>
		/// The raw buffer is held by reference, not copied; every field derived from this one reads
		/// the same array.
		/// </summary>
		public NLXFieldValue(NLXType rootType, int[] indexes, byte[] rawData)
		{
			_rootType = rootType;
			_indexes = indexes;
			_rawData = rawData;
		}

		//-------
		// public methods
		//-------
public override string ToString() // Raw converted  NLX string value
{
// The path selects which field of the root buffer is formatted.
return _rootType._nlxSynchroValue.getValueAsString(_rawData, _indexes, true);
}
		public double ToNumeric()
		{
			// Only Basic fields convert; enum, array and structured fields throw here rather than
			// returning a number.
			if(VarType.category != JALBERIO.Network.TypeCategory.NUMERIC) throw new Exception("ToNumeric method not supported.\nOnly numeric type can be converted to double.");
                NLX.Converter.StructuredValue sval = _rootType._nlxSynchroValue.getStructuredValue(_rawData, _indexes);
			double val = NLXSynchroValue.FieldToDouble(sval);
			return val;
		}

		/// <summary>
		/// Each value has its type object and its details object.
		/// The type object provides an implemetation of the IJCIToType interface that states the
		/// category of the type ( Array, Structured, Basic, Enum, Uninitialized)
		/// Almost all time just the CIJCIType methods are used to gather information about
		/// the type.
		/// The bad thing is that such methods differs very much from one protocol to another and
		/// sometime for some protocols they cannot be implemented at all.
		/// To make the information uniform, the native side provides an AT interface with one
		/// method: Details that is safe to be used in all kind of protocol for all the category.
		/// It provides a NXN formatted table where the left column is a list of
		/// well known characteristics (name,unit of measure,...) and the right column
		/// is the relative value.
		/// </summary>
		public string [,] Details
		{
			get
			{
                string[,] details;
				// Each category builds a table of its own size, so callers must read the row count
				// from the array rather than assume eight rows.
				switch(VarType.category)
				{
					case JALBERIO.Network.TypeCategory.Array:
						details = new string[5,2];
						details[0,1] = _rootType._nlxSynchroValue._nlxValue.Name;
						details[1,1] = null;
						details[2,1] = null;
						details[3, 0] = "Raw Value";
						details[3,1] = this.ToString();
						details[4, 0] = "RawDataLen";
						details[4, 1] = _rawData.Length.ToString();
						details[0, 0] = "SNVT type";
						details[1, 0] = "TypeIndex";
						details[2, 0] = "Direction";
						break;
					case JALBERIO.Network.TypeCategory.UNKNOWN:
               			details = new string[1,2];
						details[0,0] = "No type info";
						details[0,1] = "verify your catalog settings";
						break;
					case JALBERIO.Network.TypeCategory.NUMERIC: /* LonBasic */
						details = new string[8,2];
						details[3, 0] = 	"Value";
                        NLX.Converter.StructuredValue sval = _rootType._nlxSynchroValue.getStructuredValue(_rawData, _indexes);
						// An uninitialized field yields a null Value; then only the Value row is
						// filled and every other cell stays null.
						if(sval.Value != null) // initialized, tsl and nci, no data
						{
							details[0, 0] = "Name";
							details[0,1] = sval.UnitFormat;
							details[1, 0] = "Field Index";
							// The last path entry is this field's own index within its parent,
							// e.g. path {2,0,3} gives "3".
							details[1, 1] = _indexes[_indexes.Length-1].ToString();
							details[3, 1] = sval.Value.ToString();
							details[4, 0] = "Min";
							details[4,1] = sval.Min.ToString();
							details[5,0] = "Max";
							details[5,1] = sval.Max.ToString();
							details[6,0] = "Unit of Measure";
							details[6,1] = sval.UnitOfMeasure.ToString();
							details[7, 0] = "TypeName";
							details[7, 1] = sval.TypeName.ToString();
						}
						else
							details[3, 1] = "No value";
						break;
					case JALBERIO.Network.TypeCategory.ENUM:
						details = new string[5,2];
						NLX.Converter.StructuredValue sv = _rootType._nlxSynchroValue.getStructuredValue(_rawData, _indexes);
						details[0,0] = "Name";
						details[0,1] = sv.UnitFormat;
						details[1,0] = "TypeIndex";
						details[1,1] = null;
						details[2,0] = "Direction";
						details[2,1] = null;
						details[3,0] = "Value";
						details[3,1] = sv.ToString();
						details[4, 0] = "TypeName";
						details[4, 1] = sv.TypeName.ToString();
						break;
					default:
						details = new string[8,2];
						NLX.Converter.StructuredValue sval2 = _rootType._nlxSynchroValue.getStructuredValue(_rawData, _indexes);
						details[0,0] = "Name";
						details[0,1] = "Name TBD";
						details[1,0] = "TypeIndex";
						details[1,1] = "";
						details[2,0] = "Direction";
						details[2,1] = "";
						details[3, 0] = "Value";
						details[3,1] = sval2.ToString();
						details[4, 0] = "Min";
						details[4,1] = sval2.Min.ToString();
						details[5,0] = "Max";
						details[5,1] = sval2.Max.ToString();
						details[6,0] = "Unit of Measure";
						details[6,1] = sval2.UnitOfMeasure.ToString();
						details[7, 0] = "TypeName";
						details[7, 1] = sval2.TypeName.ToString();
						break;
				}
				return details;
			}
		}

		public byte[] rawData
		{
			get
			{
				// A field has no standalone raw buffer; use getFullValueRawData for the root
				// bytes.
				throw new Exception("NOT SUPPORTED for fields");
			}
		}

		public JALBERIO.Network.IJCIType VarType
		{
			get
			{
				return new NLXFieldType(_rootType, _indexes);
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
		/// Appends one index to the path, e.g. path {1} with index 4 gives {1,4}; the original
		/// array is left untouched.
		/// </summary>
		public JALBERIO.Network.IJCIValue getField(int index)
		{
			int[] newIndexes = new int[_indexes.Length+1];
			Array.Copy(_indexes, newIndexes, _indexes.Length);
			newIndexes[_indexes.Length] = index;
			return new NLXFieldValue(_rootType, newIndexes, _rawData);
		}

		public int fieldsCount
		{
			get
			{
				System.Diagnostics.Trace.WriteLine("field count for field of structured always return 0: to be done");
				// Always reports zero, so callers cannot walk sub-fields through this count.
				return 0;
			}
		}

		public byte[] getFullValueRawData()
		{
			return _rawData;
		}
	}
}
