/*
 * Base N2 point wrapping an INetworkItem, with a settable on-network flag and a bool UpdateItem
 * taking a key retriever and main device.
 */
using JALBERIO.Common.Items;
using JALBERIO.Common.Application;
using JALBERIO.Common.Devices;

namespace JALBERIO.Common.Network.N2
{
    public interface IPoint
    {   
        INetworkItem Item 
        { get; }

        bool OnTheNetwork 
        { get; set; }

        bool UpdateItem(IKeyRetriever oKeyRetriver, IDevice oMainDevice);
    }
}
