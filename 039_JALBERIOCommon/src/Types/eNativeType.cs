/*
 * Enumeration of native data type codes, ending with an Invalid member.
 */
namespace JALBERIO.Common.Types
{
    public enum eNativeType
    {
        UN1, SN1, UN2, SN2, UN4, SN4, ShortFloat, Float, BF1, BF2, BF4, Enumeration, Struct, Textual, User,
        N2_5, N2_6, N2_7, Invalid
    };
}
