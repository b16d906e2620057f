using System;

using Intellisense;

namespace JALBERIO.FX.UI.ConditionsEditor
{   
    public enum ConditionTypeNode
    {
        Root = 0,
        Condition = 1,
        ConditionSelected = 2,
        ConditionUsed = 3
    }

    public enum LonType
    {
        Undefined,
        Nvi,
        Nvo,
        Cp
    }

    /// <summary>
    /// Stati di sincronizzazione delle variabili.
    /// Usata sia per le variabili dell'expression builder che per quelle delle proprieta' del dispositivo.
    /// </summary>
    [Flags]
    public enum VariableSyncroStatus
    {
        /// <summary>
        /// Flag values are powers of two so a variable can carry several statuses at once, for
        /// example Added and Renamed as 5.
        /// </summary>
        Unchanged = 0,
        Added = 1,
        Removed = 2,
        Renamed = 4,
        /// <summary>
        /// Unchanged is zero, so test for it by equality rather than HasFlag.
        /// </summary>
        TypeOverrideRemoved = 8
    }

}
