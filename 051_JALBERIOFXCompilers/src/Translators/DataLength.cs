namespace JALBERIO.FX.Compilers.Translators
{
    /// <summary>
    /// Byte lengths of the types a trend condition may test.
    /// </summary>
    internal static class DataLength
    {
        internal const int Byte = 1;
    }
}
