namespace JALBERIO.Common.Types
{
    /// <summary>
    /// Kind of a parameter's value.
    /// </summary>
    public enum ePropertyType
    {
        /// <summary>
        /// AlfaNumeric is 0.
        /// </summary>
        AlfaNumeric,
        Numeric,
        /// <summary>
        /// Value type that is intended to be an IP address, MAC address, etc..
        /// </summary>
        Address,

        // Members the callers use under these names.
        TextString = 3,
        Enum = 4,
        NONE = 5,
        Email = 6,
        Tel = 7,
        Float = 8,
        Integer = 9,
        Enumeration = 10,
    }
}
