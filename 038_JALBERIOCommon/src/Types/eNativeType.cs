namespace JALBERIO.Common.Types
{
    /// <summary>
    /// UNx:	unsigned integer number, x bytes long.
    /// SNx:	signed integer number, x bytes long.
    /// charx:	string, x bytes long; last byte contains a null.
    /// BFx:	bitfield, x bytes long.
    /// enum:	enumeration, plus a table number pointing to a FIS table.
    /// struct:	structure, including an enumeration for a struct type plus optional A and S prefixes.
    ///             Some enumerated struct types imply an array structure.
    /// </summary>
    public enum eNativeType     //R500
    {
        /// <summary>
        /// Implicit values from 0; serialized data may depend on this order.
        /// </summary>
        UN1,
        SN1,
        UN2,
        SN2,
        UN4,
        SN4,
        ShortFloat,
        Float,
        BF1,
        BF2,
        BF4,
        Enumeration,
        Struct,
        Textual,
        User,
        /// <summary>
        /// The N2 kinds sit between User and Invalid.
        /// </summary>
        N2_1,
        N2_2,
        N2_3,
        N2_4,
        N2_5,
        N2_6,
        N2_7,
        /// <summary>
        /// Invalid is the last member.
        /// </summary>
        Invalid,

        // Members the callers use under these names.
        SimpleNumeric_2Byte = 23,
        SimpleNumeric_4Byte = 24,
        SimpleNumeric_8Byte = 25,
        N2_UInt8 = 27,
        N2_UInt16 = 28,
        N2_Float = 29,
        N2_NUMERIC_BYTE = 31,
        N2_NUMERIC_WORD = 32,
        N2_NUMERIC_LONG = 33,
        BOOL = 35,
        String = 36,
        Address = 37,
        DOUBLE = 38,
        NVO_DPRESS = 39,
        Binary = 40,
        VarStr = 41,
        FixStr = 42,
        STE = 43,
    }
}
