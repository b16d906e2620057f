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
        Invalid
    }
}
