/*
 * Names the kind of network protocol support file: none, Prn or LonResource.
 */
namespace JALBERIO.FXBuilder.Plugins.Express.Server
{
    public enum eNetworkProtocolSupportFile
    {
        None,
        Prn,
        LonResource
    }
}
