/*
 * Read-only int limits of a region: maximum points, minimum and maximum value.
 */
namespace JALBERIO.Common.Network.N2
{
    public interface IN2RegionCapabilities
    {
        int MaxPointsSupported 
        { get; }

        int MinValueSupported
        { get; }

        int MaxValueSupported 
        { get; }
    } 
}
