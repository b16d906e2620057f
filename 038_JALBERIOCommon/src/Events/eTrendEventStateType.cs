namespace JALBERIO.Common.Events
{
    /// <summary>
    /// Describes the Trend IEvent states
    /// </summary>
    public enum eTrendEventStateType
    {
        /// <summary>
        /// State raised when the trend buffer is full.
        /// </summary>
        Buffer_full,
        /// <summary>
        /// State raised when the trend is offloaded periodically.
        /// </summary>
        Periodic_Offload
    };
}
