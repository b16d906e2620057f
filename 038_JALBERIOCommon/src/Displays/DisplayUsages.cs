using System;

namespace JALBERIO.Common.Displays
{
    /// <summary>
    /// Flags: each value is a distinct bit, so usages combine. For example, an item used on a page
    /// and in an event gives Page | Event = 1 + 4 = 5.
    /// </summary>
    [Flags]
    public enum DisplayUsages
    {
        /// <summary>
        /// None (0) means the item is referenced nowhere; IDisplayApplication.CheckItemUsage
        /// returns a value of this type.
        /// </summary>
        None = 0,

        Page = 1,
        Scheduler = 2,
        Event = 4,
        Trend = 8,
        LEDCondition = 16,
        ButtonTask = 32,
        FolderEnablerCondition = 64,

        // Members the callers use under these names.
        EnCond = 128,
        Led = 256,
        Button = 512,
    }

}// End of namespace
