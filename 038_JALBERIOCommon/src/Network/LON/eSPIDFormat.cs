/*
 * Program ID format values, Standard 8 and Development 9; neither is 0.
 */
namespace JALBERIO.Common.Network.LON
{
    public enum eSPIDFormat
    {
        Standard=8,
        Development=9,
    }
}
