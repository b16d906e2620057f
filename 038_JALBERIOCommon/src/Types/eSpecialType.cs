/*
 * Names the special value kinds. Numeric through Unknown take implicit values 0 to 9, and the rest
 * are fixed at 10 through 21.
 */
using System;

namespace JALBERIO.Common.Types
{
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
        /// <summary>
        /// Adding a member above this line would make Unknown 10, the same value as Signal_N2.
        /// </summary>
        Unknown,

        // Members the callers use under these names.
        Signal_N2 = 10,
        Temperature = 11,
        Hw_Ai_Proto = 12,
        Bits = 13,
        Enumeration = 14,
        Structure = 15,
        Text = 16,
        None = 17,
        kPressure = 18,
        eSpecialType_Scheduler = 19,
        Schedule = 20,
        Custom = 21,
    }
}
