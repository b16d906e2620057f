/*
 * Describes a PLC output item: the base Output plus an alias, a connection type, and a bit array
 * set after construction through LoadBits. MemoryAddress is the item's Index cast to a byte, so
 * outputs count up from 0 while inputs count down from 255. BuildStateOutsConfigCode reads
 * Bits[0].Name of a PLCOutput, so LoadBits must run before code generation.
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
	#region PLCOutput
	[Serializable]
	public class PLCOutput : Output, IPLCItem
	{
		#region local variables

		private PLCBit[] maBits;
		private String msAlias;
		private ePLCConnectionType meConnType;
 		#endregion

		#region contructors

		public PLCOutput(String name, IType varType, Boolean visible, FWInfo fwInfo, Boolean @internal, Boolean displayOverridable)
			: base(name, varType, visible, fwInfo, @internal, displayOverridable, false)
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
			get { return (Byte)this.Index; }
		}
		#endregion

		internal void LoadBits(PLCBit[] bits)
		{
			maBits = bits;
		}
	}
	#endregion
}
