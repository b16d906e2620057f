using System;

namespace JALBERIO.Common.Displays.Compilers
{
    /// <summary>
    /// Represents the extended behavior of a <see cref="JALBERIO.Common.Displays.IDisplayItem"/> that can be inserted
    /// into a specific display of the firmware.
    /// </summary>
    public interface IDisplayCompilableItem
    {
        /// <summary>
        /// gets or sets the location in the firmware memory area where the item was inserted
        /// </summary>
        int Index
        {
            get;
            set;
        }
    }
}
