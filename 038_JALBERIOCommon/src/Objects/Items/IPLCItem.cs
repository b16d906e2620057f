using JALBERIO.Common.Items;
using JALBERIO.Common.Types;

namespace JALBERIO.Common.Objects.Items
{
    /// <summary>
    /// A named bit inside a PLC variable.
    /// </summary>
    public interface IPLCBit
    {
        string Name { get; }

    }
    /// <summary>
    /// PLC object item with an alias, a connection kind and bit breakdown.
    /// </summary>
    public interface IPLCItem : IObjectItem, IConnectionItem
    {
        string AliasName { get; }
        ePLCConnectionType ConnectionType { get; set; }
        IPLCBit[] Bits { get; }

    }

    //IntVariable only contains bits information, not connection information, details as follows:
    /// Internal variable: information about relationship between PLC program objects but they only live in Engine side and removed in final AIS file/ data-based file 
    // connection variable: information about relationship between PLC objects and external objects (like micro, embedded obj) but they only live in Engine side and removed in final AIS file/ data-based file 
    // Link object: persist connection information and variable between PLC objects and  external objects (like micro, embedded obj), then will be written on AIS file/ data-based file
    /// <summary>
    /// Value contains bitfield name and list of bits information(bit index and bit length in 4 bytes int)
    /// </summary>
    public interface IPLCInternalVariable
    {
        #region Data

        #region Properties

        //Name of the Internal variable
        string Name { get; }
        /// <summary>
        /// Selects the meaning of Value and Bits, for example a constant or a bitfield.
        /// </summary>
        eIntVarType IntVarType { get; }

        IPLCBit[] Bits { get; }
        /// <summary>
        /// Per the summary, the bits sit within a 4-byte int.
        /// </summary>
        int Value { get; }

        #endregion

        #endregion

    }
 
}
