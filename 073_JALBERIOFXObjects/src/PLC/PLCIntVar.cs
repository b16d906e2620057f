/*
 * Describes PLC internal variables. PLCIntVar holds a name, a type tag, and either a value or a
 * bit array, and each subclass fixes the tag and picks the matching constructor. PLCIntBitfieldVar
 * carries bits and PLCIntConstVar carries a value. PLCIntBitVar and PLCIntByteVar carry neither,
 * so their Bits stay null and their Value stays 0.
 */
using System;
using JALBERIO.Common.Objects;
using JALBERIO.Common.Items;
using JALBERIO.Common.Objects.Items;

namespace JALBERIO.FX.Objects.PLC
{
	#region base class

	[Serializable]
	public abstract class PLCIntVar : IPLCInternalVariable
	{
		#region local variables

		private String msName;
		private eIntVarType meIntVarType;
		private Int32 miValue;
		private PLCBit[] maBits;

		#endregion

		#region contructors

		/// <summary>
		/// Sets only name and type; Value stays 0 and Bits stays null.
		/// </summary>
		public PLCIntVar(String Name, eIntVarType IntVarType) 
		{			
			msName = Name;
			meIntVarType = IntVarType;
		}

		public PLCIntVar(String Name, eIntVarType IntVarType, Int32 iValue) 
		{
			msName = Name;
			meIntVarType = IntVarType;
			miValue = iValue;
		}

		/// <summary>
		/// Keeps the caller's array by reference.
		/// </summary>
		public PLCIntVar(String Name, eIntVarType IntVarType, PLCBit[] aBits) 
		{
			msName = Name;
			meIntVarType = IntVarType;
			maBits = aBits;
		}

		#endregion

		#region IPLCInternalVariable Members

		public String Name
		{
			get { return msName; }
		}

		public eIntVarType IntVarType
		{
			get { return meIntVarType; }
		}

		public IPLCBit[] Bits
		{
			get { return maBits; }
		}

		/// <summary>
		/// Set only through the constructor that takes a value; it is 0 for every other kind.
		/// </summary>
		public Int32 Value
		{
			get { return miValue; }
		}

		#endregion
	}
	#endregion

    #region classes
	#region PLCBit
	[Serializable]
	public class PLCBit : IPLCBit 
	{ 
		#region local variables

		private String msName;
		private Byte mbtIndex;

		#endregion

		#region contructors

		/// <summary>
		/// Leaves the index at 0.
		/// </summary>
		public PLCBit(String name)
		{
			msName = name;
		}

		public PLCBit(String name, Byte index)
		{
			msName = name;
			mbtIndex = index;
		}
		#endregion

		#region IPLCBit

		public String Name
		{
			get { return msName; }
		}
		#endregion
	}
	#endregion

	#region PLCIntBitfieldVar
	[Serializable]
	public class PLCIntBitfieldVar : PLCIntVar
	{
		#region contructors

		public PLCIntBitfieldVar(String Name, PLCBit[] aBits) : base(Name, eIntVarType.Int_Bitfield, aBits) 
		{
		}
		#endregion
	}
	#endregion

	#region PLCIntBitVar
	[Serializable]
	public class PLCIntBitVar : PLCIntVar
	{
		#region contructors

		public PLCIntBitVar(String Name) : base(Name, eIntVarType.Int_Bit) 
		{
		}
		#endregion
	}
	#endregion

	#region PLCIntByteVar
	[Serializable]
	public class PLCIntByteVar : PLCIntVar
	{
		#region contructors

		public PLCIntByteVar(String Name) : base(Name, eIntVarType.Int_Byte) 
		{
		}
		#endregion
	}
	#endregion

	#region PLCIntConstVar
	[Serializable]
	public class PLCIntConstVar : PLCIntVar
	{
		#region contructors

		public PLCIntConstVar(String Name, Int32 Value) : base(Name, eIntVarType.Int_Constant, Value) 
		{
		}
		#endregion
	}
	#endregion
    #endregion

}
