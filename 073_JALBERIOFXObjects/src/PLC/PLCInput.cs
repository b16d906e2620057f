/*
 * Describes a PLC input item: the base Input plus an alias, a connection type, and a bit array
 * filled after construction through LoadBits. MemoryAddress counts down from MAX_ADDRESS by the
 * item's Index, so Index 3 gives 252; inputs fill memory from the top, while PLCOutput counts up
 * from 0.
 */
using System;
using JALBERIO.Common;
using JALBERIO.Common.Types;
using JALBERIO.Common.Items;
using JALBERIO.FX.Objects.Items;
using JALBERIO.Common.Objects.Items;
using JALBERIO.Common.Objects;

namespace JALBERIO.FX.Objects.PLC
{
	#region classes

	#region PLCInput

	[Serializable]
	public class PLCInput : Input, IPLCItem
	{
		#region local variables

		const Byte MAX_ADDRESS = 255;

		private String msAlias;
		private PLCBit[] maBits;
		private ePLCConnectionType meConnType;
		
		#endregion

		#region contructors

		public PLCInput(String name, Boolean visible, String compLst, Boolean mandatory, FWInfo fwInfo)
			: base(name, visible, compLst, mandatory, fwInfo, false)
		{
		}

		#endregion

		#region IPLCItem

		public ePLCConnectionType ConnectionType
		{
			get { return meConnType; }
			set { meConnType = value; }
		}

		public String AliasName
		{
			get { return msAlias; }
			set { msAlias = value; }
		}

		public IPLCBit[] Bits
		{
			get { return maBits; }
		}

		public Byte MemoryAddress
		{
			get { return (Byte)(MAX_ADDRESS - (Byte)this.Index); }
		}
		#endregion

		/// <summary>
		/// Keeps the array as given; Bits is null until this runs.
		/// </summary>
		internal void LoadBits(PLCBit[] bits)
		{
			maBits = bits;
		}
	}
	#endregion

    #endregion
}
