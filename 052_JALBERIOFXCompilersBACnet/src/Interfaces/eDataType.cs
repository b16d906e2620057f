/*
 * The value kinds Utils.ConstValueToHexString converts: four unsigned widths, float and string.
 */
using System;

namespace JALBERIO.FX.Compilers.BACnet.Interfaces
{
    public enum eDataType
    {
        UInt8,
        UInt16,
        UInt32,
        UInt64,
        Float,
        String,
    }
}
