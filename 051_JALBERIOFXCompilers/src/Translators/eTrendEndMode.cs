namespace JALBERIO.FX.Compilers.Translators
{
    /// <summary>
    /// Values of the buffer-full event's end-mode parameter ("11").
    /// </summary>
    internal enum eTrendEndMode : short
    {
        /// <summary>
        /// Stop, and broadcast the samples as they become available.
        /// </summary>
        NotNATInt32Value = 1,
        /// <summary>
        /// Wrap around when the buffer is full.
        /// </summary>
        Full = 2
    }
}
