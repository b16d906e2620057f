using JALBERIO.Common.Collections;
using JALBERIO.Common.Items;
using JALBERIO.Common.Trends;
using JALBERIO.FX.Displays.Interfaces.Points;

namespace JALBERIO.FX.Displays.Interfaces.Trends
{
    /// <summary>
    /// Interface for an application trend, extending functionality of an ITrend.
    /// </summary>
    public interface IApplicationTrend
    {
        /// <summary>
        /// Trend identification name.
        /// </summary>
        string DisplayName { get; set; }
        /// <summary>
        /// Reference to an ITrend.
        /// </summary>
        ITrend RelatedTrend { get; }
        /// <summary>
        /// Si unit for the associated datapoint, it could be or not an alternate representation.
        /// </summary>
        string UoMSI { get; }
        /// <summary>
        /// Us unit for the associated datapoint, it could be or not an alternate representation.
        /// </summary>
        string UoMUS { get; }
    }

    /// <summary>
    /// Interface for the trend info on my display.
    /// </summary>
    public interface ITrendsInfo
    {
        /// <summary>
        /// Maximum number of trends alowed.
        /// </summary>
        int MaxTrends { get; }
        /// <summary>
        /// Maximum number of characters for the trend identification name.
        /// </summary>
        int MaxTextLength { get; }
    }
}
