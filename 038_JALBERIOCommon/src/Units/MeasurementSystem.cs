/*
 * Selects the primary (0) or secondary (1) measurement system.
 */
namespace JALBERIO.Common.Units
{
    public enum MeasurementSystem
    {
        Primary = 0,
        Secondary,
    }
}
