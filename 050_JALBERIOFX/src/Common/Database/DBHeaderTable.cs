/*
 * Reads and writes fixed positions in a header table: an eight-digit hex identifier taken from
 * byte 8 onward, and a two-byte value written at byte 10.
 */
using System;

using JALBERIO.Common.Application.Compiler;
using JALBERIO.Utilities.Converters;

namespace JALBERIO.FX.Common.Database
{
    public class DBHeaderTable : DBTable
    {
        private const int CHECKSUM_INDEX     = 0;
        private const int APPLICATION_ID_INDEX = 8;
        

        public DBHeaderTable(ITableKey table)
            : base(table)
        {
        }

        public string GetGUUID()
        {
            string data = BaseConverter.ByteToHex(GetBytes());
            // Each byte becomes two hex digits, so index 8 maps to character 16, and the 8
            // characters cover bytes 8 to 11.
            return data.Substring(APPLICATION_ID_INDEX * 2, 8);
        }

        public void UpdateApplicationID(ushort dataXor)
        {
            byte[] vb = BaseConverter.SwapBytes(BitConverter.GetBytes(dataXor));
            // Overwrites bytes 10 and 11 in place.
            CopyRange("CRC", 10, vb);
        }
    }
}
