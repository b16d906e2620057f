using System;
using JALBERIO.Common.Items;
using JALBERIO.Common.Objects;

namespace JALBERIO.FX.Objects
{
	/// <summary>
	/// Firmware database information of an item.
	/// </summary>
	[Serializable]
	public class FWInfo : IFwInfo
	{
		private eFwDBType		_eDBType		;
		private short			_shOffset		;
		private short			_shPosition		;
		private byte			_btSize			;
		private byte[]			_raw = null		;

		/// <summary>
		/// Constructs a new firmware info class
		/// </summary>
		/// <param name="dbTYpe">Firmware DB type</param>
		/// <param name="dbSize">Firmware DB size</param>
		/// <param name="dbPos">Firmware DB position</param>
		public FWInfo(eFwDBType dbTYpe, byte dbSize, short dbPos) : this(dbTYpe, dbSize, dbPos, -1)
		{
		}

        /// <summary>
        /// A negative value means no sharing offset; Offset then falls back to the offset set
        /// through SetOffset.
        /// </summary>
        private short _shSharingOffset = -1;

		/// <summary>
		/// Constructs a new firmware info class
		/// </summary>
		/// <param name="dbTYpe">Firmware DB type</param>
		/// <param name="dbSize">Firmware DB size</param>
		/// <param name="dbPos">Firmware DB position</param>
        /// <param name="shSharingOffset">Sharing DB offset</param>
		public FWInfo(eFwDBType dbTYpe, byte dbSize, short dbPos, short shSharingOffset)
		{
			_eDBType = dbTYpe;
			_btSize	= dbSize;
			_shPosition = dbPos;
            _shSharingOffset = shSharingOffset;

			// The raw buffer is sized from the declared size and starts zeroed; a size of 0 gives
			// an empty buffer.
			_raw = new byte[_btSize];
		}

		#region IFwInfo Members

		/// <summary>
		/// Firmware database type
		/// </summary>
		public eFwDBType Type { get {return _eDBType;} }

		/// <summary>
		/// Firmware database size
		/// </summary>
		public byte Size { get { return _btSize;} }
		
		/// <summary>
		/// Firmware database offset
		/// </summary>
		public short Offset 
        {
            get
            {
                // A sharing offset of zero or more takes precedence over any offset set with
                // SetOffset.
                if (_shSharingOffset >= 0)
                    return _shSharingOffset;

                return _shOffset;
            }
        }
		
		/// <summary>
		/// Firmware database position
		/// </summary>
		public short Position { get { return _shPosition;} }
		
		/// <summary>
		/// Value of firmware database in raw format
		/// </summary>
		public byte[] Raw	{ get {	return this._raw;} }

		/// <summary>
		/// to be called after constructor, when size is unknown at construction
		/// </summary>
		public void SetSize(byte size)
		{
			_btSize = size;
			// Resizing replaces the raw buffer with a new zeroed one, so earlier raw contents are
			// discarded.
			_raw = new byte[_btSize];
		}

		/// <summary>
		/// offset for firmware database, outside domain knowledge
		/// </summary>
		public void SetOffset(short offset)
		{
			_shOffset = offset;
		}	
	
		#endregion
	}
}
