/*
 * Named LON functional block with a settable long key.
 */
namespace JALBERIO.Common.Network.LON
{
    public interface ILONFunctionalBlock
    {
        string Name { get; set; }
        long Key { get; set;}
    }
}
