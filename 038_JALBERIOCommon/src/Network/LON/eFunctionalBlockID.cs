/*
 * Backed by long, so values cast to ILONFunctionalBlock.Key without narrowing.
 */
namespace JALBERIO.Common.Network.LON
{
    public enum eFunctionalBlockID : long
    {
        System   = 0,
        Primary  = 20000
    }
}
