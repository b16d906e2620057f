/*
 * Returns a PRN profile through its single method GetPRNProfile.
 */
namespace JALBERIO.Common.Network.N2
{
    public interface IPRNParser
    {
        IPRNProfile GetPRNProfile();
    }
}
