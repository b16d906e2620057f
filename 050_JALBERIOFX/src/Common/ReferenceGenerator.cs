/*
 * Packs display and item references into two-byte arrays, choosing the bit layout from the
 * reference type.
 */
using System;
using System.Text;
using JALBERIO.Common.Items;
using JALBERIO.Common.Application;

namespace JALBERIO.FX.Common
{
    public class ReferenceGenerator
    {
        #region static members
        /// <summary>
        /// An expIndex of -1 returns two zero bytes. Otherwise byte 0 ORs 0xd8 with the type
        /// shifted left one bit, and byte 1 keeps the low 8 bits of expIndex, so 300 becomes 44.
        /// </summary>
        public static byte[] BuildDisplayReference(short expIndex, eDisplayRefType dispRefType)
        {
            byte[] result = new byte[2];
            if (expIndex != -1)
            {
                result[0] = (byte)(0xd8 | ((byte)dispRefType << 1));
                result[1] = (byte)expIndex;
            }

            return result;
        }

        /// <summary>
        /// Types with no case of their own, including both persistent-constant types, return two
        /// zero bytes. Convert.ToByte throws OverflowException for an index or subIndex outside 0
        /// to 255.
        /// </summary>
        public static byte[] BuildItemReference(eRefType refType, short index, short subIndex)
        {
            byte[] result = new byte[2];
            byte[] indexBytes = new byte[2];

            byte type = (byte)refType;
            switch (refType)
            {
                case eRefType.NVISupply:
                case eRefType.CPSupply:
                    // The type fills the bits from bit 5 up and subIndex the low bits; the low
                    // bits stay zero when subIndex is -1.
                    if (subIndex != -1)
                        result[0] = (byte)(((byte)subIndex) | (type << 5));
                    else
                        result[0] = (byte)(type << 5);
                    result[1] = System.Convert.ToByte(index);
                    break;
                case eRefType.OutputSupply:
                    result[0] = (byte)(((byte)subIndex) | (type << 5));
                    result[1] = System.Convert.ToByte(index);
                    break;
                case eRefType.DistribStructSupply:
                    result[0] = (byte)(((byte)refType << 4) | System.Convert.ToByte(subIndex));
                    result[1] = System.Convert.ToByte(index);
                    break;
                case eRefType.DistribArraySupply:
                    // The index is split across both bytes: its upper bits go into byte 0, and its
                    // lowest bit becomes bit 7 of byte 1. Example: index 5 and subIndex 3 give
                    // byte 0 = (type << 4) | 2 and byte 1 = 0x83.
                    result[0] = (byte)(((byte)((byte)refType << 4)) | (System.Convert.ToByte(index) >> 1));
                    result[1] = (byte)(System.Convert.ToByte(subIndex) | (System.Convert.ToByte(index) << 7));
                    break;
                case eRefType.DistribNVSupply:
                case eRefType.DistribCPSupply:
                case eRefType.DistribLocalLink:
                    // REF_CUSTOM_CODES
                    indexBytes = BitConverter.GetBytes(index);
                    result[0] = (byte)(((byte)refType << 3) | indexBytes[1]);
                    result[1] = indexBytes[0];
                    break;
                case eRefType.rtPersistantConstSNVT:
                    // Do not create any reference because this is only for
                    // the snvt editor to determine what the current value is.
                    // no generation required.
                    break;
                case eRefType.rtPersistantConstSCPT:
                case eRefType.rtNot_Available:
                default:
                    break;
            }

            return result;
        }
        #endregion
    }
}
