namespace JALBERIO.FX.Displays.Interfaces.Points
{
    /// <summary>
    /// GetMin and GetMax give the value range written into the compiled tables.
    /// </summary>
    public interface ICompilableNumericDataPoint : ICompile
    {
        /// <summary>
        /// Gets the max.
        /// </summary>
        double GetMax();

        /// <summary>
        /// Gets the min.
        /// </summary>
        double GetMin();
    }
}
