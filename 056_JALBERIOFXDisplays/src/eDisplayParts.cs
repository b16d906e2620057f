/*
 * Bit flags that select which display parts apply, so values can be combined.
 */
using System;


namespace JALBERIO.FX.Displays
{
    [Flags]
    internal enum eDisplayParts
    {
        None        = 0,
        Events      = 1,
        /// <summary>
        /// Shifts give bits 1, 2 and 4, so All equals 7.
        /// </summary>
        Trends      = 1 << 1,
        Schedulers  = 1 << 2,
        All         = eDisplayParts.Events | 
                      eDisplayParts.Trends | 
                      eDisplayParts.Schedulers
    }
}
