/*
 * Declares a callback that receives a LON profile together with an asynchronous value provider.
 */
using JALBERIO.Network;
using JALBERIO.Network.LON;

namespace JALBERIO.PlugIns.LON.FXPlugIn.MD
{
    public delegate void UpdateNetworkProfile(ILonProfile profile, IAsynchValueProvider asynchValueProvider);
}
