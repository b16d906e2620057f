#region Using directives

using System;

#endregion

namespace JALBERIO.Common.Types
{
    /// <summary>
    /// Unknown is the last member; it is not 0.
    /// </summary>
    public enum eEditingType
    {
        Numeric,
        IPAddress,
        Enum,
        Textual,
        Bitfield,
        GenericStruct,
        Scheduler,
        /// <summary>
        /// The member name is used as declared.
        /// </summary>
        Swicth,
        Signal,
        Unknown
    }
}
