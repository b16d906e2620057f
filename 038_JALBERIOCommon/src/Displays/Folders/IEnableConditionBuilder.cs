/*
 * A builder for enable conditions; the parameterless overload is marked Obsolete, so calls to it
 * raise a compiler warning and callers should pass the application item instead.
 */
using System;

using JALBERIO.Common.Displays.Points;
using JALBERIO.Common.Items;

namespace JALBERIO.Common.Displays.Folders
{
    public interface IEnableConditionBuilder : IBuilder
    {
        [Obsolete("Deprecated. Please use CreateEnableCondition(IApplicationItem) instead")]
        IEnableCondition CreateEnableCondition();

        IEnableCondition CreateEnableCondition(IApplicationItem cp);
    }
}
