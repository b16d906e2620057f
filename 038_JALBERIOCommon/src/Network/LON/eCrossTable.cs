/*
 * Two cross table kinds; Standard is 0 and therefore the default.
 */
namespace JALBERIO.Common.Network.LON
{
    public enum eCrossTable
    {
        Standard,
        Extended,
    }
}
