/*
 * Holds the index, size, offset and database type of a firmware item, all fixed at construction,
 * plus a list type that can still be changed afterwards.
 */
using System;
using JALBERIO.FX;
namespace FXSimulatorEngine
{
	internal class DispaFWCntxt
	{
		private ushort moIndex;
		private byte moSize;
		private ushort moOffset;
		private eFWDBType moDBType;
		private eListableType moListType;
		public eFWDBType DBType
		{
			get{ return moDBType;}
		}
		public ushort Offset
		{
			get{ return moOffset;}
		}

		public eListableType ListType
		{
			get{ return moListType;}
			set{moListType =value;}
		}

		public ushort Index
		{
			get{ return moIndex;}
		}
		public byte Size
		{
			get{ return moSize;}
		}

		/// <summary>
		/// Index is stored as ushort, but only values 0 to 255 can be passed in.
		/// </summary>
		public DispaFWCntxt(byte iIndex, byte iSize, ushort Offset, eFWDBType DBType)
		{
			moIndex = iIndex;
			moSize = iSize;
			moOffset = Offset;
			moDBType = DBType;
		}
		
		/// <summary>
		/// Offset and DBType keep their default values with this constructor.
		/// </summary>
		public DispaFWCntxt(byte iIndex, byte iSize)
		{
			moIndex = iIndex;
			moSize = iSize;
		}

	}
}
