namespace JALBERIO.FX.Displays.Interfaces
{
    /// <summary>
    /// Describes a type of statistic that can be calculated on an application.
    /// </summary>
    public enum StatisticType
    {
        /// <summary>
        /// Selects which statistics GetStatisticInfos returns.
        /// </summary>
        Application,
        Memory
    }
}
