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
        Address
    }
}
