using System;

namespace JALBERIO.Common.Types
{
    /// <summary>
    /// Unknown is last, so the default value 0 is Numeric.
    /// </summary>
    public enum eSpecialType
    {
        Numeric=0,
        IPAddress,
        Enum,
        Textual,
        Bitfield,
        GenericStruct,
        Scheduler,
        Swicth,
        Signal,        
        Unknown
    }
}
