using System;

using JALBERIO.Common.Exceptions;
using JALBERIO.Common.Objects;

namespace JALBERIO.Common.Items
{
    /// <summary>
    /// Firmware database details for an item.
    /// </summary>
    public interface IFwInfo
    {
        eFwDBType Type { get; }
        /// <summary>
        /// Byte size, limited to 0 through 255 by its type.
        /// </summary>
        byte Size { get; }
        Int16 Offset { get; }
        Int16 Position { get; }
        /// <summary>
        /// Raw bytes of the firmware entry.
        /// </summary>
        byte[] Raw { get; }

        /// <summary>
        /// Method used to specify a different size of the item 
        /// when creating an association between the item itself (attributes included), 
        /// and a device that does not fit with the configuration given at starting time.
        /// </summary>
        /// <param name="nSize"></param>
        void SetSize(byte nSize);
    }
}
