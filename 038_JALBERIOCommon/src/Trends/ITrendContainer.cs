/*
 * Holds trends and one trend event under a settable unit system. LoadTrends and LoadTrendEvent
 * accept them, and Trends and TrendEvent read them back.
 */
#region Using directives

using System.Collections.Generic;

using JALBERIO.Common.UoM;
using JALBERIO.Common.Items;
using JALBERIO.Common.Events;

#endregion

namespace JALBERIO.Common.Trends
{
    public interface ITrendContainer
    {
        eMeasureSystem UnitSystem { get; set; }
        IList<ITrend> Trends { get; }
        ITrendEvent TrendEvent { get; }
        void LoadTrends(IList<ITrend> trends);
        void LoadTrendEvent(ITrendEvent oTrendEvent);
    }
}
