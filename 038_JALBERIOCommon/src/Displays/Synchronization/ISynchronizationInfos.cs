/*
 * Synchronization info is a list of per-point entries, and each entry exposes one point.
 */
using System.Collections.Generic;

using JALBERIO.Common.Displays.Points;

namespace JALBERIO.Common.Displays.Synchronization
{
    public interface ISynchronizationInfos
    {
        List<ISynchronizationPointInfo> GetPointsInfos();
    }

    public interface ISynchronizationPointInfo
    {
        IPoint Point { get; }
    }
}
