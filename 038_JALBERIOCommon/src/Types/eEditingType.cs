/*
 * Lists the editing styles a value can use. The implicit members run 0 to 9, from Numeric to
 * Unknown. The explicit styles continue from None = 10 and leave gaps at 15 and 16.
 */
#region Using directives

using System;

#endregion

namespace JALBERIO.Common.Types
{
    public enum eEditingType
    {
        Numeric,
        IPAddress,
        Enum,
        Textual,
        Bitfield,
        GenericStruct,
        Scheduler,
        Swicth,
        Signal,
        Unknown,

        // Members the callers use under these names.
        None = 10,
        NumberTextStates = 11,
        TimeStateAndTimerValue = 12,
        BinaryStates = 13,
        NumberValue = 14,
        Time = 17,
        Readonly = 18,
        _PID = 19,
        DatePicker = 20,
    }
}
