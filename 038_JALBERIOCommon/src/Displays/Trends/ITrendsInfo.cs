namespace JALBERIO.Common.Displays.Trends
{
    /// <summary>
    /// Device limits for trends.
    /// </summary>
    public interface ITrendsInfo
    {
        /// <summary>
        /// The maximum number of Trends that could be defined
        /// </summary>
        int MaxTrends { get; }

        /// <summary>
        /// The maximum length of a Trend string (in bytes)
        /// </summary>
        int MaxTextLength { get; }
    }
}
