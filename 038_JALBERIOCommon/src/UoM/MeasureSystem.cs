namespace JALBERIO.Common.UoM
{
    /// <summary>
    /// The network variants are 2 and 3. Primary and Secondary in MeasurementSystem map only to 0
    /// and 1.
    /// </summary>
    public enum MeasureSystem
    {
        SI = 0,
        US,
        NETWORK_SI,
        NETWORK_US,

        // Members the callers use under these names.
        Undefined = 4,
        English = 5,
        Unit = 6,
    };
}
