using System;
using JALBERIO.Common;
using JALBERIO.Common.Items;

namespace JALBERIO.FX.Displays.Interfaces.Folders
{
    /// <summary>
    /// Represents an IEnableCondition builder.
    /// </summary>
    public interface IEnableConditionBuilder : IBuilder
    {
        /// <summary>
        /// Creates an unnamed enabling condition with no associated DP.
        /// </summary>
        [Obsolete("Deprecated. Please use CreateEnableCondition(IApplicationItem) instead")]
        IEnableCondition CreateEnableCondition();

        /// <summary>
        /// Creates a new enable condition with a reference to an associated dp.
        /// Else, the enable condition will be created with a null DP
        /// </summary>
        /// <param name="cp">A display application item containing info to create a dp</param>
        IEnableCondition CreateEnableCondition(IApplicationItem cp);
    }
}
